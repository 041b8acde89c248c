''' <summary>
''' Loads dated upper and lower level records for trading symbols from a Jet database and keeps them
''' in memory by symbol. CSWLevelData confirms that a symbol is listed in the Symbols table. It then
''' reads the table named after that symbol in date order into parallel arrays. CSWLevels holds
''' these objects in a SortedList keyed by symbol and owns the shared connection. Its mbLeaveDBOpen
''' flag decides whether Add and Reload open and close the connection on each call or leave it open
''' until Dispose.
''' </summary>
Public Class CSWLevelData
    ''' <summary>
    ''' Holds the name as read back from the Symbols table, and LoadData uses it as the name of the
    ''' table to read.
    ''' </summary>
    Private msSymbol As String

    ''' <summary>
    ''' Number of rows loaded; once LoadData finishes, each array below has exactly this length.
    ''' </summary>
    Private mnRecs As Integer
    ''' <summary>
    ''' Parallel arrays: the same index in each describes one row, sorted by ascending Date.
    ''' </summary>
    Private madDate() As Date
    Private mabUsesUpperLvl() As Boolean
    Private mafUpperLvl() As Single
    Private mabUsesLowerLvl() As Boolean
    Private mafLowerLvl() As Single

    ''' <summary>
    ''' Private, so instances come only from CreateSWLevelData, which always fills them with data.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns Nothing when the symbol has no row in Symbols; the caller must pass a connection
    ''' that is already open.
    ''' </summary>
    Public Shared Function CreateSWLevelData(ByVal oConn As PelviLix.CADOConnection, ByVal sSymbol As String) As CSWLevelData
        Dim sSQL As String
        Dim oRS As OleDb.OleDbDataReader

        CreateSWLevelData = Nothing

        ' Double quotes inside the symbol are doubled so the value stays inside the quoted SQL
        ' literal.
        sSQL = "SELECT [Symbols].[Symbol] FROM [Symbols] WHERE ((([Symbols].[Symbol])=""" & Replace(sSymbol, """", """""") & """));"
        oRS = oConn.GetDataReader(sSQL)
        If oRS.Read Then
            CreateSWLevelData = New CSWLevelData
            CreateSWLevelData.msSymbol = oRS.GetString(oRS.GetOrdinal("Symbol"))
            oRS.Close()

            ' The reader is closed first because LoadData opens another reader on the same
            ' connection.
            CreateSWLevelData.LoadData(oConn)
        Else
            oRS.Close()
        End If
    End Function

    ''' <summary>
    ''' Reload calls this again to replace every array with fresh data.
    ''' </summary>
    Public Sub LoadData(ByVal oConn As PelviLix.CADOConnection)
        Dim sSQL As String
        Dim oRS As OleDb.OleDbDataReader
        Dim nSize As Integer

        sSQL = "SELECT [" & msSymbol & "].* FROM [" & msSymbol & "] ORDER BY [" & msSymbol & "].[Date];"
        oRS = oConn.GetDataReader(sSQL)

        ' Capacity starts at 100 and grows by 100. For 250 rows it goes 100, 200, 300, and the
        ' arrays are then trimmed to 250.
        nSize = 100

        mnRecs = 0
        ReDim madDate(nSize - 1)
        ReDim mabUsesUpperLvl(nSize - 1)
        ReDim mafUpperLvl(nSize - 1)
        ReDim mabUsesLowerLvl(nSize - 1)
        ReDim mafLowerLvl(nSize - 1)

        Do While oRS.Read
            madDate(mnRecs) = oRS.GetDateTime(oRS.GetOrdinal("Date"))
            mabUsesUpperLvl(mnRecs) = oRS.GetBoolean(oRS.GetOrdinal("UpLevelIsNumeric"))
            ' The integer column is widened into a Single array.
            mafUpperLvl(mnRecs) = oRS.GetInt32(oRS.GetOrdinal("UpLevel"))
            mabUsesLowerLvl(mnRecs) = oRS.GetBoolean(oRS.GetOrdinal("DownlevelIsNumeric"))
            mafLowerLvl(mnRecs) = oRS.GetInt32(oRS.GetOrdinal("Downlevel"))

            mnRecs += 1
            ' Grows the arrays as soon as they are full, so the next row always has a free slot.
            If mnRecs = nSize Then
                nSize += 100
                ReDim Preserve madDate(nSize - 1)
                ReDim Preserve mabUsesUpperLvl(nSize - 1)
                ReDim Preserve mafUpperLvl(nSize - 1)
                ReDim Preserve mabUsesLowerLvl(nSize - 1)
                ReDim Preserve mafLowerLvl(nSize - 1)
            End If
        Loop
        ' Trims to the row count; a table with no rows gives zero-length arrays, since mnRecs - 1
        ' is -1.
        ReDim Preserve madDate(mnRecs - 1)
        ReDim Preserve mabUsesUpperLvl(mnRecs - 1)
        ReDim Preserve mafUpperLvl(mnRecs - 1)
        ReDim Preserve mabUsesLowerLvl(mnRecs - 1)
        ReDim Preserve mafLowerLvl(mnRecs - 1)

        oRS.Close()
    End Sub

    Public ReadOnly Property Symbol() As String
        Get
            Symbol = msSymbol
        End Get
    End Property

    Public ReadOnly Property NumRecs() As Integer
        Get
            NumRecs = mnRecs
        End Get
    End Property

    ''' <summary>
    ''' Index runs from 0 to NumRecs - 1, earliest date first.
    ''' </summary>
    Default Public ReadOnly Property [Date](ByVal nIndex As Integer) As Date
        Get
            [Date] = madDate(nIndex)
        End Get
    End Property

    Public ReadOnly Property UsesUpperLvl(ByVal nIndex As Integer) As Boolean
        Get
            UsesUpperLvl = mabUsesUpperLvl(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrUpperLvl() As Single()
        Get
            ' Returns a copy, so callers cannot change the stored levels.
            ArrUpperLvl = CType(mafUpperLvl.Clone, Single())
        End Get
    End Property

    Public ReadOnly Property UpperLvl(ByVal nIndex As Integer) As Single
        Get
            UpperLvl = mafUpperLvl(nIndex)
        End Get
    End Property

    Public ReadOnly Property ArrLowerLvl() As Single()
        Get
            ArrLowerLvl = CType(mafLowerLvl.Clone, Single())
        End Get
    End Property
    Public ReadOnly Property LowerLvl(ByVal nIndex As Integer) As Single
        Get
            LowerLvl = mafLowerLvl(nIndex)
        End Get
    End Property

    Public ReadOnly Property UsesLowerLvl(ByVal nIndex As Integer) As Boolean
        Get
            UsesLowerLvl = mabUsesLowerLvl(nIndex)
        End Get
    End Property

End Class

Public Class CSWLevels
    Implements IDisposable

    ''' <summary>
    ''' Keys are symbols; the SortedList keeps them in key order, which the integer Item indexer and
    ''' IndexOf follow.
    ''' </summary>
    Private moSWLevelData As SortedList
    Private moSWLevelsConn As PelviLix.CADOConnection
    ''' <summary>
    ''' When True, the connection stays open between calls and Dispose closes it; when False, each
    ''' Add or Reload opens and closes it.
    ''' </summary>
    Private mbLeaveDBOpen As Boolean

    Public Sub New(ByVal sDatabase As String, ByVal bLeaveOpen As Boolean, ByVal bLoadAll As Boolean)
        Dim sConnStr As String
        Dim sSQL As String
        Dim sSymbol As String
        Dim oRS As OleDb.OleDbDataReader

        sConnStr = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDatabase
        moSWLevelsConn = New PelviLix.CADOConnection(sConnStr)
        moSWLevelData = New SortedList

        If bLoadAll Then
            moSWLevelsConn.Open()
            ' Set True for the loop so that each Add leaves the connection open; the real choice
            ' is stored at the end.
            mbLeaveDBOpen = True

            sSQL = "SELECT [Symbols].[Symbol] FROM [Symbols];"
            oRS = moSWLevelsConn.GetDataReader(sSQL)
            Do While oRS.Read
                sSymbol = oRS.GetString(oRS.GetOrdinal("Symbol"))
                Add(sSymbol)
            Loop
            oRS.Close()
            If Not bLeaveOpen Then
                ' The flag is still True here, so the connection is closed explicitly when it
                ' should not stay open.
                moSWLevelsConn.Close()
            End If
        End If

        mbLeaveDBOpen = bLeaveOpen
    End Sub

    ''' <summary>
    ''' Closes the connection only when it was kept open, because in the other mode each call has
    ''' already closed it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mbLeaveDBOpen Then
            moSWLevelsConn.Close()
        End If
        moSWLevelsConn.Dispose()
        moSWLevelsConn = Nothing
        moSWLevelData = Nothing
    End Sub

    ''' <summary>
    ''' Refreshes every loaded symbol in place; objects already handed to callers see the new
    ''' arrays.
    ''' </summary>
    Public Sub Reload()
        Dim nIndex As Integer

        If Not mbLeaveDBOpen Then
            moSWLevelsConn.Open()
        Else
            If moSWLevelsConn.State = ConnectionState.Closed Then
                moSWLevelsConn.Open()
            End If
        End If
        For nIndex = 0 To moSWLevelData.Count - 1
            CType(moSWLevelData.GetByIndex(nIndex), CSWLevelData).LoadData(moSWLevelsConn)
        Next nIndex
        If Not mbLeaveDBOpen Then
            moSWLevelsConn.Close()
        End If
    End Sub

    ''' <summary>
    ''' The position follows sorted symbol order, so it can shift after an Add or Remove.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nindex As Integer) As CSWLevelData
        Get
            Item = CType(moSWLevelData.GetByIndex(nindex), CSWLevelData)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for a symbol that is not loaded, as the SortedList indexer does for a
    ''' missing key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sSymbol As String) As CSWLevelData
        Get
            Item = CType(moSWLevelData.Item(sSymbol), CSWLevelData)
        End Get
    End Property

    ''' <summary>
    ''' With bAdd set, a missing symbol is loaded first. If it is not in Symbols, Add returns -1 and
    ''' this still yields Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sSymbol As String, ByVal bAdd As Boolean) As CSWLevelData
        Get
            If Not moSWLevelData.Contains(sSymbol) Then
                If bAdd Then
                    Add(sSymbol)
                Else
                    Item = Nothing
                    Exit Property
                End If
            End If
            Item = CType(moSWLevelData.Item(sSymbol), CSWLevelData)
        End Get
    End Property

    ''' <summary>
    ''' Throws on a duplicate. Returns -1 when the database has no such symbol; otherwise returns
    ''' the new entry's sorted position.
    ''' </summary>
    Public Function Add(ByVal sSymbol As String) As Integer
        Dim oData As CSWLevelData

        If moSWLevelData.Contains(sSymbol) Then
            ' The duplicate check runs before the connection is opened, so a duplicate leaves the
            ' connection state unchanged.
            Throw New Exception(CallaRo.modLocalize.TL("Unable to add symbol " & sSymbol & ". Symbol is already loaded.", New Object() {}))
        End If

        If Not mbLeaveDBOpen Then
            moSWLevelsConn.Open()
        Else
            If moSWLevelsConn.State = ConnectionState.Closed Then
                moSWLevelsConn.Open()
            End If
        End If
        oData = CSWLevelData.CreateSWLevelData(moSWLevelsConn, sSymbol)
        If oData Is Nothing Then
            If Not mbLeaveDBOpen Then
                moSWLevelsConn.Close()
            End If
            Add = -1
        Else
            moSWLevelData.Add(sSymbol, oData)
            If Not mbLeaveDBOpen Then
                moSWLevelsConn.Close()
            End If
            Add = IndexOf(sSymbol)
        End If
    End Function

    Public Function IndexOf(ByVal sSymbol As String) As Integer
        IndexOf = moSWLevelData.IndexOfKey(sSymbol)
    End Function

    Public Sub Remove(ByVal sSymbol As String)
        moSWLevelData.Remove(sSymbol)
    End Sub

    Public Function Contains(ByVal sSymbol As String) As Boolean
        Contains = moSWLevelData.Contains(sSymbol)
    End Function

End Class
