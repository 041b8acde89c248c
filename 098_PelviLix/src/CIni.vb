' Stores application settings as section and item pairs, either in Windows INI files through
' shared kernel32 wrappers or in a typed table of a DAO database with an in-memory cache.
' Initialize and the constructors open or create the database file and table, read every row into
' mcolData (a case-insensitive map from section name to a SortedList of item values), and keep a
' dynaset recordset open for writes. The LoadData overloads read only from that cache and convert
' the stored object to the requested type. The SaveData overloads go through SaveTypedData, which
' updates the cache and, in database mode, the matching row. Delete and copy operations run SQL on
' the table and then requery the recordset or reinitialize, so the cache and table agree; Dispose
' clears all of this, so Initialize must run again before further use.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.Runtime.Serialization
Imports System.Collections.Generic
Imports CallaRo
Imports dao


''' <summary>
''' IComparable compares only the cached section data, and ISerializable writes only that cache, so
''' a deserialized instance is always memory-only; the INSINI and INSDisplaySettings members near
''' the end forward to the public load and save methods.
''' </summary>
<Serializable(), ComClass("4806BD66-2473-4A20-BCF9-942B3F6D4618", "8CD2797D-4B53-4552-9CF5-5481E753DFC5")> Public Class CIni
    Implements IComparable
    Implements IDisposable
    Implements INSDisplaySettings
    Implements INSINI
    Implements ISerializable


    ' Data Types
    Public Enum enuIniType
        ' Defines the datatype we want to store
        enuIniNone
        ''' <summary>
        ''' These values are stored as integers in the Type column, counting up from enuIniNone = 0,
        ''' so inserting or reordering members changes what existing rows mean; BuildDataList skips
        ''' rows whose Type is 0.
        ''' </summary>
        enuIniBoolean
        enuIniDate
        enuIniLong
        enuIniString
        enuIniSingle
        enuIniDouble
        enuIniCurrency
        enuIniBlob ' Compression not properly supported
    End Enum

    ' Latest ini Version
    Private Const DEFAULT_SECTION As String = "Default"
    ''' <summary>
    ''' New() seeds this item under DEFAULT_SECTION in the cache, and CreateINITable writes the same
    ''' names as literal text into the first row of a new table.
    ''' </summary>
    Private Const DEFAULT_ITEM_VERSION As String = "Version"

    ''' <summary>
    ''' Written as the Version item's string value, both by New() and into each newly created table;
    ''' BuildDataList loads it like any other string item.
    ''' </summary>
    Private Const INI_VERSION As String = "2005 R1"
    ' VERSION HISTORY:
    '   2005 R1 - Oct 10, 2005.  Modified to support database-based storage with data types.
    '   1996 R4 - Dec 10, release.
    '   1996 R3 - Nov 29, update.
    '   1996 R2 - Aug 1996, Sold

    Public ReadOnly Property DatabasePath() As String
        Get
            ' Empty in memory mode; for a caller-supplied database it holds that database's Name
            ' rather than the path that was passed in.
            Return msDatabasePath
        End Get
    End Property

    Public ReadOnly Property Table() As String
        Get
            ' Empty in memory mode; SwitchToMemory resets it, and Init or ConnectDB sets it.
            Return msTable
        End Get
    End Property

    ''' <summary>
    ''' Init replaces this engine on every Initialize call, with the caller's engine or
    ''' goDBEngine(), and Cleanup sets it to Nothing, so a value set here lasts only until one of
    ''' those runs; ConnectDB uses whatever engine is current.
    ''' </summary>
    Public Property DBEngine() As DBEngine
        Get
            DBEngine = moDBEngine
        End Get

        Set(ByVal Value As DBEngine)
            moDBEngine = Value
        End Set
    End Property

#Region "VB6 Emulation Methods"
    ''' <summary>
    ''' ANSI profile API imports. Callers fill the returned-text String with nulls to the size they
    ''' pass, and the returned count tells how many characters were written into it.
    ''' </summary>
    Private Declare Function GPPS Lib "kernel32" Alias "GetPrivateProfileStringA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpApplicationName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpKeyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Private Declare Function WPPS Lib "kernel32" Alias "WritePrivateProfileStringA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpApplicationName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpKeyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer As String, ByVal nSize As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpAppName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Reads one value, growing the buffer by 50 characters until the count shows the text was not
    ''' cut short: when a value is truncated, the API reports nSize - 1 characters. For a
    ''' 70-character value, the 50-character try returns 49 and loops, and the 100-character try
    ''' returns 70 and stops. A missing item yields sDefault.
    ''' </summary>
    Public Shared Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        ' IO read
        Dim sz As String
        Dim n As Integer
        Dim m_nMaxLen As Integer

        Do
            ' m_nMaxLen starts at 0, so the first pass asks for 50 characters.
            m_nMaxLen = m_nMaxLen + 50
            sz = New String(Chr(0), m_nMaxLen)
            n = GPPS(sSection, sItem, sDefault, sz, m_nMaxLen, sPath)
        Loop Until n < m_nMaxLen - 1

        ' CString keeps only the text before the first null, since the rest of the buffer is
        ' padding, and Trim$ then strips leading and trailing spaces.
        LoadStringFromIni = Trim$(CString(sz))
    End Function

    ''' <summary>
    ''' Only the text True, compared without regard to case, reads as True; any other stored text,
    ''' such as 1 or Yes, gives False, and a missing item falls back to the default through its True
    ''' or False text.
    ''' </summary>
    Public Shared Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        Dim sDefault As String
        sDefault = CType(IIf(bDefault, "True", "False"), String)

        Dim sResult As String
        sResult = LoadStringFromIni(sPath, sSection, sItem, sDefault)

        Return StrComp(sResult, "True", CompareMethod.Text) = 0
    End Function

    ''' <summary>
    ''' Passing a null item name makes the API return every item name in the section, each ending in
    ''' a null, with an extra null after the last. When that list is truncated it reports nSize - 2,
    ''' hence the different loop test. Each name is then looked up with LoadStringFromIni into a
    ''' case-insensitive SortedList.
    ''' </summary>
    Public Shared Function LoadSectionFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sDefault As String) As SortedList
        Dim sz As String
        Dim n As Integer
        Dim acolItem As SortedList = New SortedList(New CaseInsensitiveComparer)
        Dim m_nMaxLen As Integer

        Do
            m_nMaxLen = m_nMaxLen + 50
            sz = New String(Chr(0), m_nMaxLen)
            n = GPPS(sSection, vbNullString, sDefault, sz, m_nMaxLen, sPath)
        Loop Until n < m_nMaxLen - 2

        ' n is 0 when nothing came back, and returning here avoids asking Left$ for n - 1 = -1
        ' characters, which would throw.
        If n = 0 Then
            ' No data
            Return acolItem
        End If

        ' For items A and BC the buffer holds A, null, BC, null with n = 5; keeping n - 1 = 4
        ' characters drops the last null, so Split gives exactly A and BC with no empty entry at
        ' the end.
        sz = Left$(sz, n - 1)

        Dim asSplit() As String
        Dim nCounter As Integer
        asSplit = Strings.Split(sz, vbNullChar)
        For nCounter = 0 To asSplit.GetLength(0) - 1
            ' Each value costs a separate API call, and SortedList.Add throws if two names compare
            ' equal when case is ignored.
            acolItem.Add(asSplit(nCounter), LoadStringFromIni(sPath, sSection, asSplit(nCounter), sDefault))
        Next

        Return acolItem

    End Function

    ''' <summary>
    ''' Uses the same grow-and-retry pattern in steps of 10000 characters with
    ''' GetPrivateProfileSectionNames, whose buffer also ends in a double null and which reports
    ''' nSize - 2 when it runs out of room. Names are returned in the order the API gives them, with
    ''' no sorting or case folding; a count of 0 gives an empty list.
    ''' </summary>
    Public Shared Function LoadSectionNamesFromIni(ByVal sPath As String) As Generic.List(Of String)

        Const DEFAULT_NAME_BUFFER_LEN As Integer = 10000
        Dim sBuff As String
        Dim lCharCount As Integer
        Dim alSectionName As New Generic.List(Of String)
        Dim lMaxLen As Integer


        Do
            lMaxLen = lMaxLen + DEFAULT_NAME_BUFFER_LEN
            sBuff = New String(Chr(0), lMaxLen)
            lCharCount = GetPrivateProfileSectionNames(sBuff, lMaxLen, sPath)
        Loop Until lCharCount < lMaxLen - 2

        If lCharCount = 0 Then
            Return alSectionName
        End If

        sBuff = Left(sBuff, lCharCount - 1)
        Dim asSplit() As String
        Dim nCounter As Integer
        asSplit = Strings.Split(sBuff, vbNullChar)
        For nCounter = 0 To asSplit.GetLength(0) - 1
            alSectionName.Add(asSplit(nCounter))
        Next
        Return alSectionName
    End Function

    ''' <summary>
    ''' Returns the text before the first null, or the whole string when there is none; the unused
    ''' part of a preallocated buffer stays filled with nulls.
    ''' </summary>
    Private Shared Function CString(ByVal sz As String) As String
        Dim nPos As Integer

        nPos = InStr(sz, vbNullChar)

        If nPos > 0 Then
            CString = Left$(sz, nPos - 1)
        Else
            CString = sz
        End If

    End Function

    Public Shared Sub SaveStringToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
        ' Pretty simple routine.  NS_WritePrivateProfileString will create the Section and
        '  keywords that need to be created as well.

        Dim lngR As Long
        ' A zero return means failure. Err.LastDllError then holds the Win32 code from the Declare
        ' call: 5 produces the read-only hint, and any other code is quoted in the message. Both
        ' cases throw through Err.Raise with error number -1.
        lngR = WPPS(sSection, sItem, sValue, sPath)

        If lngR = 0 Then
            If Err.LastDllError = 5 Then
                Err.Raise(-1, "CIni.SaveStringToIni", "Access denied!" & vbCrLf & vbCrLf & "Is the file " & sPath & " read-only?")
            Else
                Err.Raise(-1, "CIni.SaveStringToIni", "Failed to save to " & sPath & " with error code " & Err.LastDllError & ".")
            End If
        End If
    End Sub

    ''' <summary>
    ''' sData replaces the whole section, so the caller must build it in the API's layout of
    ''' item=value entries, each ending in a null. Unlike SaveStringToIni, this method takes the
    ''' path as its last argument. Failures are raised the same way.
    ''' </summary>
    Public Shared Sub SaveSectionToIni(ByVal sSection As String, ByVal sData As String, ByVal sPath As String)
        Dim lngR As Long
        lngR = WritePrivateProfileSection(sSection, sData, sPath)

        If lngR = 0 Then
            If Err.LastDllError = 5 Then
                Err.Raise(-1, "CIni.SaveSectionToIni", "Access denied!" & vbCrLf & vbCrLf & "Is the file " & sPath & " read-only?")
            Else
                Err.Raise(-1, "CIni.SaveSectionToIni", "Failed to save to " & sPath & " with error code " & Err.LastDllError & ".")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the literal text True or False, the same spelling that LoadStringBooleanFromIni
    ''' compares against.
    ''' </summary>
    Public Shared Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
        Dim sNewValue As String
        sNewValue = CType(IIf(bNewValue, "True", "False"), String)
        SaveStringToIni(sPath, sSection, sItem, sNewValue)
    End Sub

#End Region


    ' Database-based INIs
    Public Sub SwitchToMemory()
        ' A caller-supplied database is left alone, so an instance that borrows one cannot leave
        ' database mode.
        If mbExternalDatabase = True Then
            Exit Sub
        End If

        ' The recordset is closed before the database it belongs to.
        If mrsData IsNot Nothing Then
            mrsData.Close()
        End If
        mrsData = Nothing

        If moDB IsNot Nothing Then
            moDB.Close()
        End If
        moDB = Nothing

        ' With mbDatabase False, SaveTypedData and the Delete methods touch only mcolData, which
        ' still holds everything loaded so far.
        mbDatabase = False
        msDatabasePath = ""
        msTable = ""

    End Sub

    ''' <summary>
    ''' Moves the current cache into a fresh table. The old cache is set aside, the target table is
    ''' dropped and recreated holding only its Version row, and every cached item is written back
    ''' through SaveTypedData with a type chosen from the value's runtime type. Any rows already in
    ''' sTable are lost.
    ''' </summary>
    Public Sub SwitchToDB(ByVal sPath As String, ByVal sTable As String)
        If mbExternalDatabase = True Then
            ' Note that this scenario is not fully tested.
            Exit Sub
        End If

        Dim colCurrentIniData As SortedList(Of String, SortedList)
        ' The previous cache is held in a local because DropTable and Initialize below replace
        ' mcolData; the empty map created next is only a placeholder until BuildDataList builds
        ' the real one.
        colCurrentIniData = mcolData
        mcolData = New SortedList(Of String, SortedList)(System.StringComparer.CurrentCultureIgnoreCase)

        ' ConnectDB opens the target file, creating it if it is missing, so DropTable has a
        ' database to run against. DropTable then cleans up this instance, which is why Initialize
        ' must follow before any save.
        ConnectDB(sPath, sTable)
        DropTable()
        If mbExternalDatabase = True Then
            Initialize(sPath, sTable, Nothing, moDB, goDBEngine)
        Else
            ' Initialize recreates the dropped table through GetTableRecordSet and rebuilds
            ' mcolData from it, so at this point the cache holds only Default Version.
            Initialize(sPath, sTable)
        End If

        Dim acolSection As SortedList
        Dim sSection As String
        Dim sItem As String
        Dim nSection As Integer
        Dim nItem As Integer
        Dim vData As Object
        Dim nType As enuIniType

        For nSection = 0 To colCurrentIniData.Count - 1

            acolSection = colCurrentIniData(colCurrentIniData.Keys(nSection))
            sSection = colCurrentIniData.Keys(nSection)

            For nItem = 0 To acolSection.Count - 1

                sItem = CStr(acolSection.GetKey(nItem))
                vData = acolSection.GetByIndex(nItem)
                ' Select Case True takes the first matching type. Byte, Integer and Long all map
                ' to the DataLong column, and any type not listed becomes enuIniNone, which
                ' SaveTypedData writes as text with Type 0.
                Select Case True
                    Case (vData.GetType.Equals(GetType(Single)))
                        nType = enuIniType.enuIniSingle
                    Case (vData.GetType.Equals(GetType(Boolean)))
                        nType = enuIniType.enuIniBoolean
                    Case (vData.GetType.Equals(GetType(Date)))
                        nType = enuIniType.enuIniDate
                    Case (vData.GetType.Equals(GetType(Byte)))
                        nType = enuIniType.enuIniLong
                    Case (vData.GetType.Equals(GetType(Integer)))
                        nType = enuIniType.enuIniLong
                    Case (vData.GetType.Equals(GetType(Long)))
                        nType = enuIniType.enuIniLong
                    Case (vData.GetType.Equals(GetType(String)))
                        nType = enuIniType.enuIniString
                    Case (vData.GetType.Equals(GetType(Double)))
                        nType = enuIniType.enuIniDouble
                    Case (vData.GetType.Equals(GetType(Decimal)))
                        nType = enuIniType.enuIniCurrency
                    Case (vData.GetType.Equals(GetType(Byte())))
                        nType = enuIniType.enuIniBlob
                    Case Else
                        nType = enuIniType.enuIniNone
                End Select

                ' When the old cache also holds Default Version, that item is already in the new
                ' cache, so saving it edits the existing row instead of adding a second one.
                SaveTypedData(sSection, sItem, nType, vData)

            Next

        Next

        colCurrentIniData.Clear()
        colCurrentIniData = Nothing

    End Sub

    ''' <summary>
    ''' Opens the file shared and read-write, with the password in the connect string (just ;pwd=
    ''' when no password is given). Only an error whose HelpLink ends in the four digits 3050 is
    ''' retried, after a 50 ms pause; any other error is rethrown at once.
    ''' </summary>
    Private Function DatabaseOpen(ByVal sDatabasePath As String, ByVal sPassword As String) As dao.Database
        Dim blnTriedOnce As Boolean = False
        Dim lRetries As Integer
TRY_TO_OPEN_AGAIN:
        Try
            Return moDBEngine.OpenDatabase(sDatabasePath, False, False, ";pwd=" & sPassword)
        Catch ex As Exception
            modOTError.Log("CIni.OpenDatabase Exception: " & sDatabasePath)

            If ex.HelpLink IsNot Nothing AndAlso ex.HelpLink.Length > 4 AndAlso IsNumeric(Right(ex.HelpLink, 4)) AndAlso CInt(Right(ex.HelpLink, 4)) = 3050 Then
                If blnTriedOnce = False Then
                    blnTriedOnce = True
                    lRetries = 0
                End If
                modOTError.Log("CIni.OpenDatabase Exception: Error 3050, Retry... - " & " " & sDatabasePath)
                ' lRetries counts failed attempts. Failures one to five each pause and jump back;
                ' the sixth makes lRetries 6 and rethrows, so there are at most six attempts.
                lRetries = lRetries + 1

                Threading.Thread.Sleep(50)

                If lRetries > 5 Then
                    modOTError.Log("CIni.OpenDatabase Exception: Error 3050 Retried 5 times. - " & " " & sDatabasePath)
                    Throw ex
                End If
            Else
                Throw ex
            End If

            ' Jumps back to the label above the Try, so the whole open is attempted again with a
            ' fresh Try.
            GoTo TRY_TO_OPEN_AGAIN

        End Try
    End Function

    ''' <summary>
    ''' Opens without a password, creating the file first if it is missing.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sTable As String)
        Initialize(sPath, sTable, Nothing)
    End Sub

    ''' <summary>
    ''' When Dir finds no file at sPath, a new empty database is created with the fixed locale
    ''' connect string and closed straight away, so Init can open it like any existing file. Any
    ''' database this instance already had open is closed first.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String)

        If Len(Dir(sPath)) = 0 Then

            If moDB IsNot Nothing Then
                moDB.Close()
                moDB = Nothing
            End If

            ' moDBEngine is set to goDBEngine() here for the create call; Init chooses the engine
            ' again regardless.
            moDBEngine = goDBEngine()
            moDB = moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            moDB.Close()
            moDB = Nothing
        End If

        Init(sPath, sTable, sPassword, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Passing oDB makes this instance borrow that database: Init takes the path from oDB.Name,
    ''' marks it external, and Cleanup later leaves it open. With oDB Nothing, the file at sPath
    ''' must already exist, because this overload does not create it.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub Initialize(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As Database, ByVal oDBEngine As DBEngine)
        Init(sPath, sTable, sPassword, oDB, oDBEngine)
    End Sub

    ''' <summary>
    ''' Every Initialize overload ends here: it chooses the engine, closes any database this
    ''' instance opened, opens or adopts the database, and then loads the table.
    ''' </summary>
    Private Sub Init(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As Database, ByVal oDBEngine As DBEngine)

        If oDBEngine Is Nothing Then
            moDBEngine = goDBEngine()
        Else
            moDBEngine = oDBEngine
        End If

        If moDB IsNot Nothing Then
            moDB.Close()
            moDB = Nothing
        End If

        ' The password is kept for ConnectDB, which reopens files with it.
        msPassword = sPassword

        If oDB Is Nothing Then
            msDatabasePath = sPath
            moDB = DatabaseOpen(msDatabasePath, msPassword)
            mbExternalDatabase = False
        Else
            msDatabasePath = oDB.Name
            moDB = oDB
            mbExternalDatabase = True
        End If

        msTable = sTable
        ' mbDatabase must be True before GetTableRecordSet, because CreateINITable throws in
        ' memory mode.
        mbDatabase = True

        ' The recordset must be opened before BuildDataList, which walks mrsData from its first
        ' row to EOF.
        GetTableRecordSet()
        BuildDataList()


    End Sub

    ''' <summary>
    ''' Replaces the cache with one built from mrsData; the query's ORDER BY on Section and Item
    ''' makes rows arrive grouped by section. Each row's Type picks the single Data column to read,
    ''' so the value is cached as whatever .NET type DAO returns for that column.
    ''' </summary>
    Private Sub BuildDataList()

        If mcolData IsNot Nothing Then
            mcolData.Clear()
            mcolData = Nothing
        End If

        mcolData = New SortedList(Of String, SortedList)(System.StringComparer.CurrentCultureIgnoreCase)
        ' Load the INI data into memory.
        Dim sSection As String
        Dim sItem As String
        Dim acolSection As SortedList
        Dim vData As Object
        Dim nType As enuIniType

        While Not (mrsData.EOF = True)

            nType = CType(mrsData.Fields("Type").Value, enuIniType)

            ' Rows with Type 0 are skipped entirely; the Version row that CreateINITable inserts
            ' has the string type and is loaded.
            If nType <> 0 Then

                sSection = CType(mrsData.Fields("Section").Value, String)
                ' The section entry is created before the value is checked, so a section whose
                ' only rows have null values still exists in mcolData with no items, and
                ' IsExistSection reports it.
                If Not (mcolData.ContainsKey(sSection)) Then
                    acolSection = New SortedList(New CaseInsensitiveComparer)
                    mcolData.Add(sSection, acolSection)
                Else
                    acolSection = mcolData(sSection)
                End If
                sItem = CType(mrsData.Fields("Item").Value, String)

                Select Case nType
                    Case enuIniType.enuIniBoolean
                        vData = mrsData.Fields("DataBoolean").Value
                    Case enuIniType.enuIniDate
                        vData = mrsData.Fields("DataDate").Value
                    Case enuIniType.enuIniLong
                        vData = mrsData.Fields("DataLong").Value
                    Case enuIniType.enuIniString
                        vData = mrsData.Fields("DataString").Value
                    Case enuIniType.enuIniSingle
                        vData = mrsData.Fields("DataSingle").Value
                    Case enuIniType.enuIniDouble
                        vData = mrsData.Fields("DataDouble").Value
                    Case enuIniType.enuIniCurrency
                        vData = mrsData.Fields("DataCurrency").Value
                    Case enuIniType.enuIniBlob
                        vData = mrsData.Fields("DataBlob").Value
                    Case Else
                        vData = Nothing
                End Select

                ' Null columns come back as DBNull rather than Nothing, so both checks are made;
                ' skipped items stay in the table.
                If vData IsNot Nothing Then
                    If Not (IsDBNull(vData)) Then
                        acolSection.Add(sItem, vData)
                    End If
                End If
            End If

            ' MoveNext after the last row sets EOF and ends the loop; on an empty table EOF is
            ' already True and the cache stays empty.
            mrsData.MoveNext()

        End While

    End Sub

    ''' <summary>
    ''' Creates the table on first use, then opens an updatable dynaset sorted by Section and Item,
    ''' which SaveTypedData uses for FindFirst, Edit, AddNew and Requery. The table name is placed
    ''' in brackets, so names with spaces work.
    ''' </summary>
    Private Sub GetTableRecordSet()
        ' Load the ini data recordset.
        Dim sSQL As String

        If TableExists(msTable) = False Then
            CreateINITable(msTable)
        End If

        sSQL = "SELECT * FROM [" & msTable & "] ORDER BY Section ASC, Item ASC"
        mrsData = moDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
    End Sub

    ''' <summary>
    ''' Does anything only for an instance that owns its database. It creates the file if it is
    ''' missing, closes whatever is open, and reopens sPath with the stored password, or with no
    ''' connect string when there is none; unlike DatabaseOpen, it does not retry. mbDatabase is set
    ''' True in both cases, so DropTable can run afterwards.
    ''' </summary>
    Private Sub ConnectDB(ByVal sPath As String, ByVal sTable As String)

        If mbExternalDatabase = False Then

            If Len(Dir(sPath)) = 0 Then
                ' A newly created database stays open only until the block below closes it, so the
                ' file is then reopened the same way as an existing one.
                If moDB IsNot Nothing Then moDB.Close()
                moDB = moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            End If

            If moDB IsNot Nothing Then
                moDB.Close()
                moDB = Nothing
            End If

            If msPassword IsNot Nothing AndAlso msPassword.Length > 0 Then
                moDB = moDBEngine.OpenDatabase(sPath, False, False, ";pwd=" & msPassword)
            Else
                moDB = moDBEngine.OpenDatabase(sPath, False, False, Nothing)
            End If
            msDatabasePath = sPath

            msTable = sTable

        End If

        mbDatabase = True

    End Sub

    ''' <summary>
    ''' Each setting takes one row: Section and Item form the primary key, Type holds the enuIniType
    ''' number, and only the Data column matching that type is written by SaveTypedData. The numbers
    ''' stored in Type must stay in step with enuIniType.
    ''' </summary>
    Private Sub CreateINITable(ByVal sTableName As String)

        Dim sSQL As String
        If mbDatabase = False Then
            Throw New Exception("CreateINIDatable called in memory-only mode")
        End If

        sSQL = "CREATE TABLE [" & sTableName & "] (" & _
           "[Section] TEXT(255) NOT NULL, " & _
           "[Item] TEXT(255) NOT NULL, " & _
           "[Type] INT NOT NULL, " & _
           "[Description] TEXT(255), " & _
           "[DataBoolean] BIT, " & _
           "[DataDate] DATETIME, " & _
           "[DataLong] LONG, " & _
           "[DataString] MEMO, " & _
           "[DataSingle] SINGLE, " & _
           "[DataDouble] DOUBLE, " & _
           "[DataCurrency] CURRENCY, " & _
           "[DataBlob] LONGBINARY, " & _
           "Primary Key([Section], [Item]))"

        moDB.Execute(sSQL)

        ' refresh the TableDefs collection
        moDB.TableDefs.Refresh()

        ' Seeds Default Version as a string row holding INI_VERSION. Description gets text only
        ' here; SaveTypedData sets it to an empty string on new rows, and the copy methods copy
        ' it.
        sSQL = "INSERT INTO [" & sTableName & "] " & _
               "([Section], [Item], [Type], [Description], [DataString]) " & _
               "Values('Default', 'Version', " & CStr(enuIniType.enuIniString) & ", 'Version for this INI table.', '" & INI_VERSION & "')"
        moDB.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' A memory-only instance has an empty path and is left unchanged. Otherwise everything is
    ''' closed and Initialize reopens the table, so the cache again matches the table, including
    ''' rows written through other connections.
    ''' </summary>
    Public Sub Reload()
        If msDatabasePath Is Nothing OrElse msDatabasePath.Length = 0 Then
            Exit Sub
        End If

        Dispose()

        If mbExternalDatabase = False Then
            Initialize(msDatabasePath, msTable)
        Else
            Initialize(msDatabasePath, msTable, Nothing, moDB, goDBEngine)
        End If
    End Sub

    ''' <summary>
    ''' Throws in memory mode. The recordset is closed before the DROP, and afterwards the instance
    ''' is cleaned up either way, leaving mcolData Nothing; callers such as SwitchToDB must
    ''' Initialize again before loading or saving.
    ''' </summary>
    Public Sub DropTable()
        Dim sSQL As String

        If mbDatabase = False Then
            Throw New Exception("DropTable called in memory-only mode")
        End If

        If mrsData IsNot Nothing Then
            mrsData.Close()
            mrsData = Nothing
        End If

        If (TableExists(msTable) = True) Then
            sSQL = "DROP TABLE [" & msTable & "]"
            moDB.Execute(sSQL)
        End If

        ' Both branches end in Cleanup, which closes moDB only when this instance owns it.
        If mbExternalDatabase = False Then
            Dispose()
        Else
            Cleanup()
        End If
    End Sub

    ''' <summary>
    ''' Matches the name against every TableDef, ignoring case under the invariant culture; system
    ''' tables are included, and moDB must be open.
    ''' </summary>
    Public Function TableExists(ByVal sTableName As String) As Boolean

        Dim nTable As Integer

        For nTable = 0 To moDB.TableDefs.Count - 1
            If String.Compare(moDB.TableDefs(nTable).Name, sTableName, True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Opens the INI table of another database file and reads three string items from sSection,
    ''' with US, NASDAQ and empty text as defaults. Their values are saved into this instance under
    ''' the same section and item names. The third is written only when it is not empty, so an
    ''' absent value never overwrites one already here, while the first two are always written.
    ''' Initialize then reopens this instance's own table to rebuild the cache.
    ''' </summary>
    Public Sub CopyCountryAndExchange(ByVal sDBPath As String, ByVal sSection As String, ByVal sItemCountry As String, ByVal sItemExchange As String, ByVal sItemCountrySymbolsDB As String)
        Dim oIni As CIni
        Dim sCountry As String
        Dim sExchange As String
        Dim sCountrySymbolsDB As String


        ' New with a path and table creates the database file if it is missing, so a wrong sDBPath
        ' yields a new empty file and the defaults.
        oIni = New CIni(sDBPath, "INI")

        sCountry = oIni.LoadData(sSection, sItemCountry, "US")
        sExchange = oIni.LoadData(sSection, sItemExchange, "NASDAQ")
        sCountrySymbolsDB = oIni.LoadData(sSection, sItemCountrySymbolsDB, "")
        oIni.Dispose()
        oIni = Nothing

        SaveData(sSection, sItemCountry, sCountry)
        SaveData(sSection, sItemExchange, sExchange)
        If sCountrySymbolsDB.Length > 0 Then
            SaveData(sSection, sItemCountrySymbolsDB, sCountrySymbolsDB)
        End If

        Initialize(msDatabasePath, msTable, Nothing, Nothing, goDBEngine)
    End Sub

#Region "Loading"
    ''' <summary>
    ''' Every LoadData overload follows this pattern: count the call, look up the section and then
    ''' the item in the cache, and either convert the stored object with the matching VB conversion
    ''' or return the default when either key is missing. The conversion depends on the stored type,
    ''' not the overload: an Integer 0 reads as False and any other number as True, a String must
    ''' parse as a Boolean, and a value that cannot convert throws InvalidCastException.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        mnLoadCount += 1
        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CBool(mcolData(sSection)(sItem))
        Else
            Return bDefault
        End If
    End Function


    ''' <summary>
    ''' A stored string is parsed by CDate using current culture rules.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal dDefault As Date) As Date
        mnLoadCount += 1
        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CDate(mcolData(sSection)(sItem))
        Else
            Return dDefault
        End If
    End Function

    ''' <summary>
    ''' Any stored type comes back as text through CStr; a Boolean becomes True or False, and a Date
    ''' is formatted for the current culture.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CStr(mcolData(sSection)(sItem))
        Else
            Return sDefault
        End If
    End Function

    ''' <summary>
    ''' Values saved as Integer or Long throw OverflowException here when they fall outside 0 to
    ''' 255.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Byte) As Byte
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CByte(mcolData(sSection)(sItem))
        Else
            Return nDefault
        End If
    End Function

    ''' <summary>
    ''' No SaveData overload takes a Short, so these values are stored through a wider type; a
    ''' stored Integer above 32767 throws OverflowException here.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Short) As Short
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CShort(mcolData(sSection)(sItem))
        Else
            Return nDefault
        End If
    End Function

    ''' <summary>
    ''' Used by the color, form and control helpers. A stored Double is rounded by CInt to the
    ''' nearest even number on a tie, so 2.5 becomes 2.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer) As Integer
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CInt(mcolData(sSection)(sItem))
        Else
            Return nDefault
        End If
    End Function

    ''' <summary>
    ''' CType to Int64 applies VB conversion rules, so a stored Integer widens, and numeric text
    ''' converts too.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal lDefault As Long) As Long
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CType(mcolData(sSection)(sItem), Global.System.Int64)
        Else
            Return lDefault
        End If
    End Function

    ''' <summary>
    ''' A stored Double is narrowed to Single precision, which keeps only about seven significant
    ''' digits.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal fDefault As Single) As Single
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CSng(mcolData(sSection)(sItem))
        Else
            Return fDefault
        End If
    End Function

    ''' <summary>
    ''' CDbl accepts any numeric type, or text that is a number in the current culture's format.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal dDefault As Double) As Double
        mnLoadCount += 1
        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CDbl(mcolData(sSection)(sItem))
        Else
            Return dDefault
        End If
    End Function

    ''' <summary>
    ''' Pairs with the Currency column; a stored Double converts to Decimal, and NaN or an infinite
    ''' value throws OverflowException.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal fDefault As Decimal) As Decimal
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CDec(mcolData(sSection)(sItem))
        Else
            Return fDefault
        End If
    End Function

    ''' <summary>
    ''' The same, with the type named (LoadData(Of Single)(...), as 096's option finder settings
    ''' call it): a stored value is converted to T.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)> Public Function LoadData(Of T)(ByVal sSection As String, ByVal sItem As String, ByVal oDefault As T) As T
        mnLoadCount += 1
        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            ' Unlike the typed overloads, this one converts with Convert.ChangeType under the
            ' invariant culture, so stored text 1.5 reads as 1.5 whatever the machine's locale.
            ' For an enum T, the value is first converted to the enum's underlying type, such as a
            ' stored Integer 2 to Int32 2, and then cast to T, because ChangeType cannot target an
            ' enum type directly.
            Return CType(Convert.ChangeType(mcolData(sSection)(sItem), If(GetType(T).IsEnum, [Enum].GetUnderlyingType(GetType(T)), GetType(T)), Globalization.CultureInfo.InvariantCulture), T)
        Else
            Return oDefault
        End If
    End Function

    ''' <summary>
    ''' The stored array itself is returned, so changing its bytes changes the cached value; any
    ''' other stored type throws InvalidCastException.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal abDefault() As Byte) As Byte()
        mnLoadCount += 1

        If (mcolData.ContainsKey(sSection) AndAlso mcolData(sSection).ContainsKey(sItem)) Then
            Return CType(mcolData(sSection)(sItem), Byte())
        Else
            Return abDefault
        End If
    End Function


    ''' <summary>
    ''' Colors are stored as the Integer from ToArgb, so the default goes through the Integer
    ''' overload; for example, Color.Red is saved as -65536 (alpha 255, red 255). FromArgb rebuilds
    ''' a color with the same ARGB value, but it is not the named color, so an equality test against
    ''' Color.Red is False.
    ''' </summary>
    Public Function LoadData(ByVal sSection As String, ByVal sItem As String, ByVal oColor As System.Drawing.Color) As System.Drawing.Color
        ' Load the data using the encoded ARGB int.
        Dim nColor As Integer

        nColor = LoadData(sSection, sItem, oColor.ToArgb)

        ' Create a color using the ARGB integer value
        Return System.Drawing.Color.FromArgb(nColor)

    End Function

    ''' <summary>
    ''' Reads exactly 16 colors from items CustomColor_0 to CustomColor_15, each defaulting to
    ''' White. These values are ARGB integers, unlike the ColorDialog methods below, which keep
    ''' Win32 color values under the same item names in section ColorDialog.
    ''' </summary>
    Public Function LoadCustomColors(ByVal sSection As String) As System.Drawing.Color()
        Dim aoCustomColors(15) As System.Drawing.Color
        Dim nCounter As Integer

        For nCounter = 0 To aoCustomColors.Length - 1
            aoCustomColors(nCounter) = LoadData(sSection, "CustomColor_" & CStr(nCounter), System.Drawing.Color.White)
        Next

        Return aoCustomColors
    End Function

    ''' <summary>
    ''' Writes as many items as the array holds; a shorter array leaves higher-numbered items from
    ''' earlier saves in place, and LoadCustomColors still reads them.
    ''' </summary>
    Public Sub SaveCustomColors(ByVal sSection As String, ByVal aoColor() As System.Drawing.Color)
        Dim nCounter As Integer

        For nCounter = 0 To aoColor.Length - 1
            SaveData(sSection, "CustomColor_" & CStr(nCounter), aoColor(nCounter))
        Next nCounter
    End Sub

#End Region

#Region "Saving"
    ''' <summary>
    ''' Each SaveData overload only tags the value with its enuIniType and hands it to
    ''' SaveTypedData; Byte, Integer and Long all share the DataLong column.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
        SaveTypedData(sSection, sItem, enuIniType.enuIniBoolean, bData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
        SaveTypedData(sSection, sItem, enuIniType.enuIniDate, dData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
        ' Nothing is replaced with empty text because SaveTypedData silently ignores Nothing;
        ' saving Nothing therefore stores an empty string instead of leaving the old value.
        If (sData Is Nothing) Then sData = ""
        SaveTypedData(sSection, sItem, enuIniType.enuIniString, sData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal nData As Byte)
        SaveTypedData(sSection, sItem, enuIniType.enuIniLong, nData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
        SaveTypedData(sSection, sItem, enuIniType.enuIniLong, nData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal lData As Long)
        SaveTypedData(sSection, sItem, enuIniType.enuIniLong, lData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
        SaveTypedData(sSection, sItem, enuIniType.enuIniSingle, fData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal dData As Double)
        SaveTypedData(sSection, sItem, enuIniType.enuIniDouble, dData)
    End Sub

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal fData As Decimal)
        SaveTypedData(sSection, sItem, enuIniType.enuIniCurrency, fData)
    End Sub

    ''' <summary>
    ''' A Nothing array is ignored by SaveTypedData, and the previous value stays.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal abData() As Byte)
        SaveTypedData(sSection, sItem, enuIniType.enuIniBlob, abData)
    End Sub

    ''' <summary>
    ''' Stored as ToArgb through the Integer overload, matching LoadData for colors.
    ''' </summary>
    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal oColor As System.Drawing.Color)
      SaveData(sSection, sItem, oColor.ToArgb)
    End Sub

#End Region

#Region "Form Functionality"
    Public Sub SaveFormPosition(ByVal oFrm As Form)
        ' Uses the form's Name as the section.
        SaveFormPosition(oFrm, oFrm.Name)

    End Sub
    ''' <summary>
    ''' WindowState is saved before anything changes. The form is then briefly set to Normal, so
    ''' Width, Height, Left and Top record its restored bounds instead of maximized or minimized
    ''' ones, and the original state is put back afterwards.
    ''' </summary>
    Public Sub SaveFormPosition(ByVal oFrm As Form, ByVal sSectionName As String)
        Dim eWindowState As FormWindowState
        'Save the form state (normal, maximize or minimize)

        SaveData(sSectionName, "WindowState", oFrm.WindowState)

        eWindowState = oFrm.WindowState

        'Get the non maximized or minimize size
        If oFrm.WindowState <> FormWindowState.Normal Then oFrm.WindowState = FormWindowState.Normal

        SaveData(sSectionName, "Width", oFrm.Width)
        SaveData(sSectionName, "Height", oFrm.Height)
        SaveData(sSectionName, "Left", oFrm.Left)
        SaveData(sSectionName, "Top", oFrm.Top)

        ' leave as original
        If oFrm.WindowState <> eWindowState Then oFrm.WindowState = eWindowState

    End Sub
    Public Sub RestoreFormPosition(ByVal oFrm As Form, ByVal oLocationDefault As Point, ByVal oSizeDefault As Size)
        ' Uses the form's Name as the section.
        RestoreFormPosition(oFrm, oFrm.Name, oLocationDefault, oSizeDefault)
    End Sub

    ''' <summary>
    ''' Loads the position, size and state, falling back to the defaults and to the form's current
    ''' state. The location is checked against the bounds of the screen that GetBounds picks for
    ''' that point, and a coordinate outside them moves to that screen's left or top edge; with a
    ''' single screen starting at 0, a saved Left of -5000 gives X = 0. Only the corner is checked,
    ''' not the size.
    ''' </summary>
    Public Sub RestoreFormPosition(ByVal oFrm As Form, ByVal sSectionName As String, ByVal oLocationDefault As Point, ByVal oSizeDefault As Size)

        Dim oSize As System.Drawing.Size
        Dim oLocation As System.Drawing.Point
        Dim eWindowState As FormWindowState
        Dim oRect As Rectangle

        oSize = New System.Drawing.Size
        oLocation = New System.Drawing.Point

        oLocation.X = LoadData(sSectionName, "Left", oLocationDefault.X)
        oLocation.Y = LoadData(sSectionName, "Top", oLocationDefault.Y)
        oSize.Width = LoadData(sSectionName, "Width", oSizeDefault.Width)
        oSize.Height = LoadData(sSectionName, "Height", oSizeDefault.Height)
        ' WindowState was saved and is read through the Integer overload, then cast back to
        ' FormWindowState.
        eWindowState = CType(LoadData(sSectionName, "WindowState", oFrm.WindowState), FormWindowState)

        'Test if form is not outsie the screen
        oRect = System.Windows.Forms.Screen.GetBounds(oLocation)

        If oLocation.X < oRect.X Or oLocation.X > oRect.Right Then
            oLocation.X = oRect.X
        End If
        If oLocation.Y < oRect.Top Or oLocation.Y > oRect.Bottom Then
            oLocation.Y = oRect.Y
        End If

        oFrm.Location = oLocation
        ' Size is applied only to sizable border styles, so fixed dialogs keep their designed
        ' size.
        If oFrm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Or oFrm.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            oFrm.Size = oSize
        End If
        ' A saved Minimized state is not applied, so this method never opens a form minimized.
        If eWindowState <> FormWindowState.Minimized Then oFrm.WindowState = eWindowState

    End Sub

    ''' <summary>
    ''' Works like the overload above for forms whose size must not be restored: only Left, Top and
    ''' WindowState are used.
    ''' </summary>
    Public Sub RestoreFormPosition(ByVal oFrm As Form, ByVal sSectionName As String, ByVal oLocationDefault As Point)

        Dim oLocation As System.Drawing.Point
        Dim eWindowState As FormWindowState
        Dim oRect As Rectangle

        oLocation = New System.Drawing.Point

        oLocation.X = LoadData(sSectionName, "Left", oLocationDefault.X)
        oLocation.Y = LoadData(sSectionName, "Top", oLocationDefault.Y)
        eWindowState = CType(LoadData(sSectionName, "WindowState", oFrm.WindowState), FormWindowState)

        'Test if form is not outsie the screen
        oRect = System.Windows.Forms.Screen.GetBounds(oLocation)

        If oLocation.X < oRect.X Or oLocation.X > oRect.Right Then
            oLocation.X = oRect.X
        End If
        If oLocation.Y < oRect.Top Or oLocation.Y > oRect.Bottom Then
            oLocation.Y = oRect.Y
        End If

        oFrm.Location = oLocation

        If eWindowState <> FormWindowState.Minimized Then oFrm.WindowState = eWindowState

    End Sub

#End Region

#Region "Color Dialog Functionality"
    ''' <summary>
    ''' When the dialog's array has at least 16 slots, it is first filled with built-in defaults:
    ''' slot 0 gets the system Control color, slot 1 the Info color, and the rest fixed numbers, all
    ''' as Win32 color integers. Each slot is then replaced by its saved CustomColor_n value in
    ''' section ColorDialog when one exists.
    ''' </summary>
    Public Sub LoadColorDialogCustomColors(ByVal oDialog As System.Windows.Forms.ColorDialog)
        Dim lColors() As Integer
        Dim nIndex As Integer
        Dim lBlank As Integer


        'Must be defined
        lColors = oDialog.CustomColors
        If lColors.Length >= 16 Then
            lBlank = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control))
            lColors(0) = lBlank
            lColors(1) = System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Info))
            lColors(2) = 12700079
            lColors(3) = 10660214
            lColors(4) = 11265989
            lColors(5) = 6082445
            lColors(6) = 56576
            lColors(7) = 48896
            lColors(8) = 9089279
            lColors(9) = 4227327
            lColors(10) = 8684737
            lColors(11) = 410244
            lColors(12) = 13213941
            lColors(13) = 10376943
            lColors(14) = 16765595
            lColors(15) = 16288512

        End If


        ' This loop covers every slot, so with fewer than 16 slots the dialog's own values serve
        ' as the defaults.
        For nIndex = 0 To lColors.Length - 1
            lColors(nIndex) = LoadData("ColorDialog", "CustomColor_" & CStr(nIndex), lColors(nIndex))
        Next

        ' The finished array is assigned back to the dialog's CustomColors.
        oDialog.CustomColors = lColors

    End Sub

    ''' <summary>
    ''' Saves every slot as an Integer in section ColorDialog, in the Win32 form that
    ''' LoadColorDialogCustomColors reads back.
    ''' </summary>
    Public Sub SaveColorDialogCustomColors(ByVal oDialog As System.Windows.Forms.ColorDialog)
        Dim lColors() As Integer
        Dim nIndex As Integer

        lColors = oDialog.CustomColors
        For nIndex = 0 To lColors.Length - 1
            SaveData("ColorDialog", "CustomColor_" & CStr(nIndex), lColors(nIndex))
        Next


    End Sub
#End Region


    ''' <summary>
    ''' The control's Name is the section, so two controls with the same Name, even on different
    ''' forms, share one entry.
    ''' </summary>
    Public Sub SaveControlSize(ByVal oControl As System.Windows.Forms.Control)
        SaveData(oControl.Name, "Width", oControl.Width)
        SaveData(oControl.Name, "Height", oControl.Height)
    End Sub

    ''' <summary>
    ''' Missing items fall back to oSizeDefault; Location is not changed.
    ''' </summary>
    Public Sub RestoreControlSize(ByVal oControl As System.Windows.Forms.Control, ByVal oSizeDefault As Size)
        oControl.Width = LoadData(oControl.Name, "Width", oSizeDefault.Width)
        oControl.Height = LoadData(oControl.Name, "Height", oSizeDefault.Height)
    End Sub

    ''' <summary>
    ''' Returns the cached object without conversion, or vDefault. Its runtime type is whatever was
    ''' saved in this session or whatever BuildDataList read from the typed columns, so the type can
    ''' differ after Reload.
    ''' </summary>
    Public Function LoadTypedData(ByVal sSection As String, ByVal sItem As String, ByVal vDefault As Object) As Object
        Dim acolData As SortedList
        Dim vData As Object

        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)

            If acolData.Contains(sItem) Then
                vData = acolData(sItem)
            Else
                vData = vDefault
            End If
        Else
            vData = vDefault

        End If

        ' Counted even when the default is returned, as in the LoadData overloads.
        mnLoadCount += 1
        Return vData

    End Function
    ''' <summary>
    ''' On success, oList is set to the cache's own SortedList for the section, so edits made
    ''' through it change what LoadData returns but never reach the table. When the section is
    ''' missing, oList is left as it was and False is returned.
    ''' </summary>
    Public Function GetItemListInSection(ByVal sSection As String, ByRef oList As System.Collections.SortedList) As Boolean
        Dim acolData As SortedList
        Dim bExist As Boolean

        bExist = False
        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)
            oList = acolData
            bExist = True
        End If

        Return bExist

    End Function
    ''' <summary>
    ''' Collects every section whose name starts with sSearch once leading whitespace is trimmed
    ''' from the name and both sides are upper-cased, and merges them into the caller's oList, which
    ''' must already exist. A section not yet in oList is added as the cache's own list; one already
    ''' present only gains the items it lacks, so its existing values win. With sections Chart1 and
    ''' " chart2", searching chart matches both.
    ''' </summary>
    Public Function GetItemListSectionStartWith(ByVal sSearch As String, ByRef oList As System.Collections.SortedList) As Boolean
        Dim bExist As Boolean
        Dim alistKey As IList(Of String)
        Dim lnum As Integer
        Dim acolData As SortedList
        Dim sKey As String
        Dim sKeyTrim As String
        Dim acolSection As SortedList
        Dim ncounter As Integer
        Dim sItem As String
        Dim vData As Object

        alistKey = mcolData.Keys
        For lnum = 0 To alistKey.Count - 1

            sKey = alistKey(lnum)
            sKeyTrim = sKey.TrimStart().ToUpper
            If sKeyTrim.StartsWith(sSearch.ToUpper) Then
                bExist = True
                acolData = mcolData.Item(sKey)
                If Not oList.Contains(sKey) Then
                    oList.Add(sKey, acolData)
                Else
                    acolSection = CType(oList(sKey), System.Collections.SortedList)

                    For ncounter = 0 To acolData.Count - 1
                        sItem = CType(acolData.GetKey(ncounter), String)
                        If Not acolSection.Contains(sItem) Then
                            vData = acolData.GetByIndex(ncounter)
                            acolSection.Add(sItem, vData)
                        End If
                    Next
                End If
            End If
        Next

        Return bExist

    End Function
    ''' <summary>
    ''' True only when the section and item are both cached and the value is not DBNull. Rows with
    ''' null values or Type 0 are never loaded, so this returns False for them even though the row
    ''' exists.
    ''' </summary>
    Public Function IsExistData(ByVal sSection As String, ByVal sItem As String) As Boolean
        Dim acolData As SortedList
        Dim vData As Object
        Dim bExist As Boolean

        bExist = False
        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)
            If acolData.Contains(sItem) Then
                vData = acolData(sItem)
                If Not (IsDBNull(vData)) Then
                    bExist = True
                End If
            End If
        End If

        Return bExist
    End Function

    ''' <summary>
    ''' True when the section key is cached, even if it holds no items, which BuildDataList can
    ''' leave behind.
    ''' </summary>
    Public Function IsExistSection(ByVal sSection As String) As Boolean
        Dim bExist As Boolean

        bExist = False
        If mcolData.ContainsKey(sSection) Then
            bExist = True
        End If

        Return bExist
    End Function

    ''' <summary>
    ''' Writes one value to the cache and, in database mode, to its row. Nothing values, and calls
    ''' made after Dispose has cleared the cache, are ignored without error. The item is removed and
    ''' re-added, so the cache holds the new value under the spelling of sItem just given; bAddNew
    ''' records whether the item was cached before, which decides how the row is found.
    ''' </summary>
    Private Sub SaveTypedData(ByVal sSection As String, ByVal sItem As String, ByVal nType As enuIniType, ByVal vData As Object)
        Dim bAddNew As Boolean
        Dim acolData As SortedList

        If vData Is Nothing Then
            Return
        ElseIf mcolData Is Nothing Then
            Return
        End If

        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)
            If acolData.Contains(sItem) Then
                acolData.Remove(sItem)
                bAddNew = False
            Else
                bAddNew = True
            End If
        Else
            acolData = New SortedList(New CaseInsensitiveComparer)
            mcolData.Add(sSection, acolData)
            bAddNew = True
        End If

        acolData.Add(sItem, vData)

        ' In memory mode the cache is the only copy, and mnSaveCount is not incremented.
        If mbDatabase = False Then
            Exit Sub
        End If

        ' An item missing from the cache may still have a row, such as one of type 0 or one with a
        ' null value, because BuildDataList skips both, or one that another CIni on the same table
        ' added since (082's symbols databases of two types on one file). The row is looked up
        ' first, in the table read again, so a second row with the same Section and Item is not added.
        If bAddNew = True Then
            mrsData.Requery()
            mrsData.FindFirst("Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'")
            If mrsData.NoMatch = False Then
                mrsData.Edit()
            Else
                mrsData.AddNew()
                mrsData.Fields("Description").Value = ""
            End If
        Else
            ' On this path the item was already cached, so the row is taken to exist: FindFirst
            ' leads straight to Edit, with no NoMatch test and no Requery.
            mrsData.FindFirst("Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'")
            mrsData.Edit()
        End If

        ' Section and Item are written on Edit too, so an edited row takes the spelling of the
        ' names just passed.
        mrsData.Fields("Section").Value = sSection
        mrsData.Fields("Item").Value = sItem
        ' Type is set on every save, so saving an item under a different type changes which Data
        ' column is read on load; the column used before keeps its old value.
        mrsData.Fields("Type").Value = nType


        Select Case nType
            Case enuIniType.enuIniBoolean
                mrsData.Fields("DataBoolean").Value = CBool(vData)
            Case enuIniType.enuIniDate
                mrsData.Fields("DataDate").Value = CDate(vData)
            Case enuIniType.enuIniLong
                mrsData.Fields("DataLong").Value = CInt(vData)
            Case enuIniType.enuIniString
                mrsData.Fields("DataString").Value = CStr(vData)
            Case enuIniType.enuIniSingle
                mrsData.Fields("DataSingle").Value = CSng(vData)
            Case enuIniType.enuIniDouble
                mrsData.Fields("DataDouble").Value = CDbl(vData)
            Case enuIniType.enuIniCurrency
                mrsData.Fields("DataCurrency").Value = CDec(vData)
            Case enuIniType.enuIniBlob
                mrsData.Fields("DataBlob").Value = vData
            Case Else
                ' Values of any other type go to DataString as text, while Type keeps the value
                ' passed in, which BuildDataList skips when it is 0.
                mrsData.Fields("DataString").Value = CStr(vData)
        End Select

        ' Update with Force set to False commits the pending Edit or AddNew; if it throws, the
        ' cache already holds the new value.
        mrsData.Update(, False)
        mnSaveCount += 1

    End Sub

    ''' <summary>
    ''' Deletes the rows first and requeries mrsData so the recordset no longer holds them, then
    ''' removes the section from the cache; in memory mode only the cache changes. Deleting a
    ''' missing section does nothing.
    ''' </summary>
    Public Sub DeleteSection(ByVal sSection As String) Implements INSINI.DeleteSection

        If mbDatabase = True Then
            Dim sSQL As String
            sSQL = "DELETE * FROM " & "[" & msTable & "]" & " WHERE Section='" & modDBUtils.SQLFixup(sSection) & "'"
            moDB.Execute(sSQL)
            mrsData.Requery()
        End If

        If mcolData.ContainsKey(sSection) Then
            mcolData.Remove(sSection)
        End If

    End Sub

    ''' <summary>
    ''' Removes items whose names start with param_ from one section. In the table this uses the
    ''' LIKE pattern param_*, where * matches any run of characters; in the cache, each name is
    ''' trimmed and lower-cased before the prefix test.
    ''' </summary>
    Public Sub DeleteParamInOneSection(ByVal sSection As String)

        Dim acolData As SortedList
        Dim nIndex As Integer
        Dim anIndexToDelete As New ArrayList
        Dim aSQL As String

        If mbDatabase = True Then
            aSQL = "DELETE * FROM " & "[" & msTable & "]" & " WHERE Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item LIKE 'param_*'"
            moDB.Execute(aSQL)
            mrsData.Requery()
        End If

        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)

            ' Matching positions are collected in ascending order and removed from the last one
            ' back, so each RemoveAt leaves the positions still to be removed unchanged; with
            ' matches at 1 and 3, position 3 goes first, then 1.
            For nIndex = 0 To acolData.Count - 1
                If ((CType(acolData.GetKey(nIndex), String)).Trim.ToLower.StartsWith("param_")) Then
                    anIndexToDelete.Add(nIndex)
                End If
            Next

            For nIndex = anIndexToDelete.Count - 1 To 0 Step -1
                acolData.RemoveAt(CInt(anIndexToDelete(nIndex)))
            Next
            mcolData.Item(sSection) = acolData
        End If

    End Sub

    ''' <summary>
    ''' Counts from the cache, not the table. Returns -1 when the section is not cached, 0 when it
    ''' exists without param_ items, and otherwise the number of items whose trimmed, lower-cased
    ''' name starts with param_; for items param_1, Param_2 and title it returns 2.
    ''' </summary>
    Public Function GetNumberOfParametersFromDB(ByVal sSection As String) As Integer

        Dim acolData As SortedList
        Dim nIndex As Integer
        Dim nNumberParam As Integer

        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)

            For nIndex = 0 To acolData.Count - 1
                If ((CType(acolData.GetKey(nIndex), String)).Trim.ToLower.StartsWith("param_")) Then
                    nNumberParam = nNumberParam + 1
                End If
            Next

        Else
            nNumberParam = -1
        End If
        Return nNumberParam
    End Function

    ''' <summary>
    ''' Follows the same order as DeleteSection: table row, requery, then cache entry; a missing
    ''' item is not an error.
    ''' </summary>
    Public Sub DeleteItem(ByVal sSection As String, ByVal sItem As String) Implements INSINI.DeleteItem

        Dim sSQL As String
        Dim acolData As SortedList

        If mbDatabase = True Then
            sSQL = "DELETE * FROM [" & msTable & "]" & " WHERE Section='" & modDBUtils.SQLFixup(sSection) & "' AND Item='" & modDBUtils.SQLFixup(sItem) & "'"
            moDB.Execute(sSQL)
            mrsData.Requery()
        End If

        If mcolData.ContainsKey(sSection) Then
            acolData = mcolData(sSection)
            If (acolData.Contains(sItem)) Then
                acolData.Remove(sItem)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces the destination section with a copy of the source within this table. The
    ''' destination rows and cache entry are removed first. INSERT ... SELECT then copies every
    ''' source row under the new section name, including rows the cache skipped, while the cache
    ''' copy takes only the loaded items. Values are shared between the two cache lists, so a copied
    ''' byte array is the same object in both sections.
    ''' </summary>
    Public Sub CopySection(ByVal sSectionSource As String, ByVal sSectionDestination As String)

        Dim sSQL As String
        Dim colSource As SortedList
        Dim colDestination As SortedList
        Dim nIndex As Integer
        Dim sKey As String

        If mbDatabase = True Then
            sSQL = "DELETE * FROM " & "[" & msTable & "]" & " WHERE Section='" & modDBUtils.SQLFixup(sSectionDestination) & "'"
            moDB.Execute(sSQL)
        End If

        If mcolData.ContainsKey(sSectionDestination) Then
            mcolData.Remove(sSectionDestination)
        End If


        If mbDatabase = True Then
            sSQL = "INSERT INTO [" & msTable & "]" & " (Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
                               "SELECT '" & modDBUtils.SQLFixup(sSectionDestination) & "', " & _
                                 "Item, " & _
                                 "Type, " & _
                                 "Description, " & _
                                 "DataBoolean, " & _
                                 "DataDate, " & _
                                 "DataLong, " & _
                                 "DataString, " & _
                                 "DataSingle, " & _
                                 "DataDouble, " & _
                                 "DataCurrency, " & _
                                 "DataBlob " & _
                                 "FROM [" & msTable & "]" & " WHERE Section='" & modDBUtils.SQLFixup(sSectionSource) & "'"
            moDB.Execute(sSQL)
            ' Requery after both statements, so FindFirst in SaveTypedData sees the new rows.
            mrsData.Requery()
        End If

        If mcolData.ContainsKey(sSectionSource) Then
            colSource = mcolData(sSectionSource)

            colDestination = New SortedList(New CaseInsensitiveComparer)

            For nIndex = 0 To colSource.Count - 1
                sKey = CStr(colSource.GetKey(nIndex))
                colDestination.Add(sKey, colSource(sKey))
            Next

            ' When the source is not cached, the destination stays absent from the cache.
            mcolData.Add(sSectionDestination, colDestination)
        End If

    End Sub

    ''' <summary>
    ''' Copies a section from another database file into this one. The destination rows are deleted
    ''' with LIKE, so a pattern in sSectionDestination can delete several sections. The source CIni,
    ''' opened on its INI table (created if missing), runs CopyDBSectionTo against this file's path
    ''' and table, and is disposed even when that fails. This instance is then disposed and
    ''' reinitialized, so its cache picks up the rows inserted through the other connection.
    ''' </summary>
    Public Sub CopySection(ByVal sSourcePath As String, ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Dim oIniSource As CIni
        Dim sSQL As String

        If mbDatabase = False Then
            Throw New System.NotSupportedException("CopySection is not supported for non-database Ini objects")
        End If
        oIniSource = New CIni(sSourcePath, "INI")

        Try
            sSQL = "DELETE * FROM " & "[" & msTable & "]" & " WHERE Section LIKE '" & modDBUtils.SQLFixup(sSectionDestination) & "'"
            moDB.Execute(sSQL)

            oIniSource.CopyDBSectionTo(msDatabasePath, msTable, sSectionSource, sSectionDestination)
        Finally
            oIniSource.Dispose()
        End Try
        oIniSource = Nothing

        Me.Dispose()

        Initialize(msDatabasePath, msTable, Nothing, Nothing, goDBEngine)

    End Sub

    ''' <summary>
    ''' Inserts rows of this table into sDestinationTable in the file at sDestinationPath through an
    ''' IN clause, with single quotes in the path doubled. A source name containing * is used as a
    ''' LIKE pattern, and the rows keep their own section names, ignoring sSectionDestination;
    ''' otherwise only the exact section is copied and renamed. Source Chart* copies Chart1 and
    ''' Chart2 unchanged, while source Chart1 with destination Backup copies Chart1's rows as
    ''' Backup. No cache is updated here.
    ''' </summary>
    Public Sub CopyDBSectionTo(ByVal sDestinationPath As String, ByVal sDestinationTable As String, ByVal sSectionSource As String, ByVal sSectionDestination As String)
        Dim sSQL As String

        If mbDatabase = False Then
            Throw New System.NotSupportedException("CopySection is not supported for non-database Ini objects")
        End If
        If (sSectionSource.Contains("*") = True) Then
            sSQL = "INSERT INTO [" & sDestinationTable & "]" & " (Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
                                 "IN '" & Replace(sDestinationPath, "'", "''") & "' " & _
                               "SELECT Section, " & _
                                 "Item, " & _
                                 "Type, " & _
                                 "Description, " & _
                                 "DataBoolean, " & _
                                 "DataDate, " & _
                                 "DataLong, " & _
                                 "DataString, " & _
                                 "DataSingle, " & _
                                 "DataDouble, " & _
                                 "DataCurrency, " & _
                                 "DataBlob " & _
                             "FROM [" & msTable & "]" & _
                             " WHERE [Section] LIKE '" & modDBUtils.SQLFixup(sSectionSource) & "'"
        Else
            sSQL = "INSERT INTO [" & sDestinationTable & "]" & " (Section, Item, Type, Description, DataBoolean, DataDate, DataLong, DataString, DataSingle, DataDouble, DataCurrency, DataBlob) " & _
                                 "IN '" & Replace(sDestinationPath, "'", "''") & "' " & _
                               "SELECT '" & modDBUtils.SQLFixup(sSectionDestination) & "', " & _
                                 "Item, " & _
                                 "Type, " & _
                                 "Description, " & _
                                 "DataBoolean, " & _
                                 "DataDate, " & _
                                 "DataLong, " & _
                                 "DataString, " & _
                                 "DataSingle, " & _
                                 "DataDouble, " & _
                                 "DataCurrency, " & _
                                 "DataBlob " & _
                             "FROM [" & msTable & "]" & _
                             " WHERE [Section] = '" & modDBUtils.SQLFixup(sSectionSource) & "'"
        End If

        moDB.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' Produces a memory-only CIni holding new SortedLists for every section, whose item values are
    ''' shared with this instance, so a byte array is the same object in both. The clone has no
    ''' database, so its saves never reach this instance's table. The Version item that New() seeds
    ''' is cleared first, so the clone's Version is whatever this instance had.
    ''' </summary>
    Public Function Clone() As CIni
        Dim oTempIni As CIni
        Dim i As Integer
        Dim nCounterItem As Integer
        Dim oTempSortedList As System.Collections.SortedList
        Dim oData As System.Collections.SortedList

        oTempIni = New CIni ' Clone the custom data
        oTempIni.mcolData.Clear()
        For i = 0 To mcolData.Count - 1
            oData = mcolData(mcolData.Keys(i))
            oTempSortedList = New System.Collections.SortedList(New CaseInsensitiveComparer)
            For nCounterItem = 0 To oData.Count - 1
                oTempSortedList.Add(oData.GetKey(nCounterItem), oData.GetByIndex(nCounterItem))
            Next
            oTempIni.mcolData.Add(mcolData.Keys(i), oTempSortedList)
        Next

        Return oTempIni

    End Function
    ''' <summary>
    ''' Compares two sections of this instance. A missing section counts as empty, so two missing
    ''' sections compare equal, and a missing one sorts before any section with items.
    ''' </summary>
    Public Function CompareSections(ByVal sSection1 As String, ByVal sSection2 As String) As Integer
        Dim colSection1, colSection2 As SortedList
        If mcolData.ContainsKey(sSection1) Then
            colSection1 = mcolData(sSection1)
        Else
            colSection1 = New SortedList(New CaseInsensitiveComparer)
        End If
        If mcolData.ContainsKey(sSection2) Then
            colSection2 = mcolData(sSection2)
        Else
            colSection2 = New SortedList(New CaseInsensitiveComparer)

        End If
        Return CompareSections(colSection1, colSection2)
    End Function

    ''' <summary>
    ''' Orders sections by item count first, then item by item in key order: name, then runtime type
    ''' name, then value. Because types are compared by name, the same number held as a Byte and as
    ''' an Integer is unequal. Any type not handled below makes the method return 1 at once.
    ''' </summary>
    Private Function CompareSections( _
    ByVal oSection1 As SortedList, _
    ByVal oSection2 As SortedList) _
    As Integer
        Dim nCounterItem As Integer
        Dim nCounter As Integer
        Dim nCompare As Integer
        Dim oLeftValue As Object
        Dim oRightValue As Object
        Dim abLeft() As Byte
        Dim abRight() As Byte
        Dim nLeft As Double
        Dim nRight As Double

        ' Compare the number of variables in the scenario data
        nCompare = CInt(oSection1.Count).CompareTo(oSection2.Count)

        If (nCompare <> 0) Then
            Return nCompare
        End If

        ' Compare the variables in the scenario data
        For nCounterItem = 0 To oSection1.Count - 1
            ' Both lists use the case-insensitive comparer, so matching positions hold
            ' corresponding names, but String.CompareTo here is culture-sensitive and does
            ' consider case.
            nCompare = CStr(oSection1.GetKey(nCounterItem)).CompareTo(CStr(oSection2.GetKey(nCounterItem)))

            If (nCompare <> 0) Then
                Return nCompare
            End If

            oLeftValue = oSection1.GetByIndex(nCounterItem)
            oRightValue = oSection2.GetByIndex(nCounterItem)

            nCompare = oLeftValue.GetType.ToString.CompareTo(oRightValue.GetType.ToString)

            If (nCompare <> 0) Then
                Return nCompare
            End If

            If (oLeftValue.GetType Is GetType(Date)) Then
                nCompare = CDate(oLeftValue).CompareTo(CDate(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Boolean)) Then
                nCompare = CBool(oLeftValue).CompareTo(CBool(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Byte)) Then
                nCompare = CByte(oLeftValue).CompareTo(CByte(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Integer)) Then
                nCompare = CInt(oLeftValue).CompareTo(CInt(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Decimal)) Then
                nCompare = CDec(oLeftValue).CompareTo(CDec(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Long)) Then
                nCompare = CLng(oLeftValue).CompareTo(CLng(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(String)) Then
                nCompare = CStr(oLeftValue).CompareTo(CStr(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Single)) Then
                nCompare = CSng(oLeftValue).CompareTo(CSng(oRightValue))
            ElseIf (oLeftValue.GetType Is GetType(Double)) Then
                nLeft = CDbl(oLeftValue)
                nRight = CDbl(oRightValue)

                nCompare = nLeft.CompareTo(nRight)

                ' Doubles whose difference, relative to the left value, is under 1e-6 count as
                ' equal; for 100 and 100.00005 the ratio is 5e-7, so they match. When either value
                ' is 0 the exact result stands, so 0 and 1e-12 stay unequal.
                If (nCompare <> 0 AndAlso nLeft <> 0.0# AndAlso nRight <> 0.0#) Then
                    If (Math.Abs((nLeft - nRight) / nLeft) < 0.000001) Then
                        nCompare = 0
                    End If
                End If
            ElseIf (oLeftValue.GetType Is GetType(Byte())) Then
                abLeft = CType(oLeftValue, Byte())
                abRight = CType(oRightValue, Byte())

                ' A missing array sorts before a present one; otherwise the shorter array comes
                ' first, and for equal lengths the first differing byte decides.
                If abLeft Is Nothing Or abRight Is Nothing Then
                    If abLeft Is Nothing And abRight Is Nothing Then
                        nCompare = 0
                    Else
                        If abLeft Is Nothing Then
                            nCompare = -1
                        Else
                            nCompare = 1
                        End If
                    End If
                Else
                    nCompare = (abLeft.Length.CompareTo(abRight.Length))

                    If (nCompare = 0) Then
                        For nCounter = 0 To abLeft.Length - 1
                            nCompare = abLeft(nCounter).CompareTo(abRight(nCounter))

                            If (nCompare <> 0) Then Exit For
                        Next
                    End If
                End If
            Else
                Return 1
            End If

            If (nCompare <> 0) Then
                Return nCompare
            End If
        Next

        Return 0
    End Function
    ''' <summary>
    ''' Whole-cache ordering used by CompareTo: number of sections, then section names by position,
    ''' then each pair of sections through CompareSections, with the first difference deciding.
    ''' </summary>
    Private Function CompareData( _
        ByVal oData1 As SortedList(Of String, SortedList), _
        ByVal oData2 As SortedList(Of String, SortedList) _
        ) As Integer
        Dim nSectionCounter As Integer
        Dim nCompare As Integer
        Dim sKey1, sKey2 As String
        Dim acolSection1, acolSection2 As SortedList

        ' Compare the number of sections
        nCompare = CInt(oData1.Count).CompareTo(oData2.Count)

        If (nCompare <> 0) Then
            Return nCompare
        End If

        ' Compare the sections
        For nSectionCounter = 0 To oData1.Count - 1
            sKey1 = oData1.Keys(nSectionCounter)
            sKey2 = oData2.Keys(nSectionCounter)
            ' CompareTo is culture-sensitive and case-sensitive here, although the keys were
            ' stored without regard to case, so Chart and chart differ at this step.
            nCompare = sKey1.CompareTo(sKey2)

            If (nCompare <> 0) Then Return nCompare

            acolSection1 = oData1(oData1.Keys(nSectionCounter))
            acolSection2 = oData2(oData2.Keys(nSectionCounter))

            ' Compare the data in the sections
            nCompare = CompareSections( _
                acolSection1, _
                acolSection2)

            If (nCompare <> 0) Then
                Return nCompare
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Nothing sorts below any CIni, and any other non-CIni object throws ArgumentException. Only
    ''' cached data is compared, so two instances on different files are equal when their loaded
    ''' settings match.
    ''' </summary>
    Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
        Dim oData As CIni

        If (oObj Is Nothing) Then
            Return 1
        ElseIf (TypeOf oObj Is CIni = False) Then
            Throw New ArgumentException("Invalid object type (!=CIni).", oObj.ToString)
        End If

        oData = CType(oObj, CIni)

        Return CompareData(Me.mcolData, oData.mcolData)
    End Function

#Region "INSDisplaySettings Interface Implementation"
    Private Function INSDisplaySettings_LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer Implements INSDisplaySettings.LineColor
        ' Reads the color as a plain Integer through LoadData, with no conversion between Win32
        ' and ARGB forms.
        Return LoadData(sSection, sItem, lDefaultColor)
    End Function

    Private Function INSDisplaySettings_LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle Implements INSDisplaySettings.LineStyle
        ' The enum goes through the Integer overload and back, so the stored item must be a number
        ' that fits in an Integer.
        Return CType(LoadData(sSection, sItem, CInt(nDefaultLineStyle)), enuLineStyle)
    End Function

    Private Function INSDisplaySettings_LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short Implements INSDisplaySettings.LineWidth
        ' Uses the Short overload of LoadData.
        Return LoadData(sSection, sItem, nDefaultLineWidth)
    End Function
#End Region

#Region "INSINI Interface Implementation"
    ''' <summary>
    ''' The INSINI Load and Save members forward to the matching LoadData and SaveData overloads, so
    ''' they share the cache, the load counter and the database writes.
    ''' </summary>
    Private Function INSINI_LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean Implements INSINI.LoadBoolean
        Return LoadData(sSection, sItem, bDefaultData)
    End Function

    Private Function INSINI_LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date Implements INSINI.LoadDate
        Return LoadData(sSection, sItem, dDefaultData)
    End Function

    Private Function INSINI_LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer Implements INSINI.LoadLong
        Return LoadData(sSection, sItem, nDefaultData)
    End Function

    Private Function INSINI_LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single Implements INSINI.LoadSingle
        Return LoadData(sSection, sItem, fDefaultData)
    End Function

    Private Function INSINI_LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String Implements INSINI.LoadString
        Return LoadData(sSection, sItem, sDefaultData)
    End Function

    Private Function INSINI_LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oDefaultBlob As Object) As Object Implements INSINI.LoadBlob
        ' The default is cast to Byte(), so a default that is neither Nothing nor a byte array
        ' throws InvalidCastException.
        Return LoadData(sSection, sItem, CType(oDefaultBlob, Byte()))
    End Function
    Private Sub INSINI_SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean) Implements INSINI.SaveBoolean
        SaveData(sSection, sItem, bData)
    End Sub
    Private Sub INSINI_SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date) Implements INSINI.SaveDate
        SaveData(sSection, sItem, dData)
    End Sub
    Private Sub INSINI_SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer) Implements INSINI.SaveLong
        SaveData(sSection, sItem, nData)
    End Sub
    Private Sub INSINI_SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single) Implements INSINI.SaveSingle
        SaveData(sSection, sItem, fData)
    End Sub
    Private Sub INSINI_SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String) Implements INSINI.SaveString
        SaveData(sSection, sItem, sData)
    End Sub
    Private Sub INSINI_SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) Implements INSINI.SaveBlob
        ' A Nothing blob becomes a Nothing array, which SaveTypedData ignores.
        SaveData(sSection, sItem, CType(oBlob, Byte()))

    End Sub

    ''' <summary>
    ''' Nothing disposes this instance. Otherwise it borrows oDB with table Ini, and sPath is not
    ''' used for opening, since Init takes the path from oDB.Name.
    ''' </summary>
    Private Sub INSINI_Initialize(ByVal oDB As Database, ByVal sPath As String) Implements INSINI.Initialize
        If oDB Is Nothing Then
            Me.Dispose()
        Else
            Me.Initialize(sPath, "Ini", Nothing, oDB, goDBEngine)
        End If
    End Sub
    Private Function INSINI_LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String Implements INSINI.LoadStringFromIniVB6
        ' The VB6-named members call the shared INI-file helpers and use neither this instance's
        ' cache nor its database.
        Return LoadStringFromIni(sPath, sSection, sItem, sDefault)
    End Function
    Private Sub INSINI_SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String) Implements INSINI.SaveStringToIniVB6
        SaveStringToIni(sPath, sSection, sItem, sValue)
    End Sub
    Private Function INSINI_LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean Implements INSINI.LoadStringBooleanFromIni
        Return LoadStringBooleanFromIni(sPath, sSection, sItem, bDefault)
    End Function
    Private Sub INSINI_SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean) Implements INSINI.SaveStringBooleanToIni
        SaveStringBooleanToIni(sPath, sSection, sItem, bNewValue)
    End Sub

#End Region
    ''' <summary>
    ''' Works only on dbDest and the file named by sSourceName, not on this instance's state. A
    ''' linked table named LinkedTable, pointing at sTable in the source file, is created after any
    ''' old one is removed. The matching destination rows are then deleted, the source rows
    ''' inserted, and the link dropped. An empty sSection copies the whole table; otherwise sSection
    ''' is matched with LIKE on both sides.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function CopyTableDataFromExternalDB(ByVal dbDest As Database, _
                                                ByVal sTable As String, _
                                                ByVal sSourceName As String, _
                                                ByVal sSection As String) As Boolean Implements INSINI.CopyTableDataFromExternalDB

        Dim bFound As Boolean = True
        Dim tblDest As TableDef
        Dim sSQL As String

        ' Load table data
        dbDest.TableDefs.Refresh()
        ' TableDefs is refreshed before the check, so a LinkedTable left from an earlier call is
        ' found and deleted before the new definition with the same name is appended.
        If DAOTableExists(dbDest, "LinkedTable") Then
            dbDest.TableDefs.Delete("LinkedTable")
        End If
        tblDest = dbDest.CreateTableDef("LinkedTable")
        tblDest.Connect = ";DATABASE=" & sSourceName
        tblDest.SourceTableName = sTable
        dbDest.TableDefs.Append(tblDest)


        sSQL = "DELETE * FROM " & sTable
        If sSection <> String.Empty Then
            sSQL &= " WHERE Section LIKE '" & modDBUtils.SQLFixup(sSection) & "'"
        End If
        dbDest.Execute(sSQL)


        ' SELECT * relies on the source and destination tables having the same columns in the same
        ' order.
        sSQL = "INSERT INTO " & sTable & " SELECT * FROM LinkedTable"
        If sSection <> String.Empty Then
            sSQL &= " WHERE Section LIKE '" & modDBUtils.SQLFixup(sSection) & "'"
        End If
        dbDest.Execute(sSQL)
        If dbDest.RecordsAffected = 0 Then
            bFound = False
        End If
        ' Dropping LinkedTable removes only the link definition in dbDest.
        dbDest.Execute("DROP TABLE LinkedTable")

        Return True
    End Function

    '***********************************************************************
#Region " Dispose pattern "
    ''' <summary>
    ''' True when the Database object came from the caller; Cleanup then does not close it, and
    ''' SwitchToMemory and SwitchToDB return at once.
    ''' </summary>
    Private mbExternalDatabase As Boolean = False

    ''' <summary>
    ''' Also serves as INSINI.Dispose. Afterwards mcolData is Nothing, so LoadData calls fail until
    ''' Initialize runs again, while SaveData calls are silently ignored.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose, INSINI.Dispose
        ' Do not make this method Overridable (virtual) because a derived 
        ' class should not be able to override this method with a no-op or empty method.
        ' This Dispose method can be called repeatedly, 
        ' without throwing an exception.
        Cleanup()
    End Sub

    '    ' Dispose unmanaged resources or cast to IDisposable.Dispose.
    Private Sub Cleanup()
        ' Closes the recordset before the database. An external database is only released, not
        ' closed, and the engine reference is dropped too; Init sets a new one.
        If mrsData IsNot Nothing Then
            mrsData.Close()
            mrsData = Nothing
        End If
        If moDB IsNot Nothing Then
            If mbExternalDatabase = False Then
                moDB.Close()
            End If
            moDB = Nothing
        End If


        If mcolData IsNot Nothing Then
            mcolData.Clear()
            mcolData = Nothing
        End If
        moDBEngine = Nothing
    End Sub

#End Region

#Region "Private variables"
    ''' <summary>
    ''' Maps a section name (case-insensitive under the current culture) to a SortedList of item
    ''' names and values. The values keep their .NET types, which is what LoadTypedData and the
    ''' comparison methods see.
    ''' </summary>
    Private mcolData As SortedList(Of String, SortedList)  ' Collection of INI data
    ''' <summary>
    ''' Incremented by every LoadData overload and by LoadTypedData, including calls that return the
    ''' default.
    ''' </summary>
    Private mnLoadCount As Long
    ''' <summary>
    ''' Incremented only after a row is updated in database mode.
    ''' </summary>
    Private mnSaveCount As Long

    ' Database variables
    Private mbDatabase As Boolean
    Private msDatabasePath As String
    Private msTable As String
    Private msPassword As String
    Private moDBEngine As DBEngine
    Private moDB As Database
    ''' <summary>
    ''' Open dynaset on msTable, ordered by Section and Item; SaveTypedData and the delete and copy
    ''' methods keep it current with Requery.
    ''' </summary>
    Private mrsData As Recordset

#End Region
    ''' <summary>
    ''' Memory-only instance whose cache is empty apart from Default Version; it keeps an engine
    ''' from goDBEngine() for a later SwitchToDB.
    ''' </summary>
    Sub New()
        MyBase.New()
        mbDatabase = False
        msDatabasePath = ""
        msTable = ""
        msPassword = ""
        moDBEngine = goDBEngine()
        moDB = Nothing
        mrsData = Nothing
        mcolData = New SortedList(Of String, SortedList)(System.StringComparer.CurrentCultureIgnoreCase)
        ' mcolData must exist before this call, or SaveTypedData would ignore it.
        Me.SaveData(DEFAULT_SECTION, DEFAULT_ITEM_VERSION, INI_VERSION)
    End Sub
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' Indempotent assignment.
        MyBase.New()
        mbDatabase = False
        msDatabasePath = ""
        msTable = ""
        msPassword = ""
        moDBEngine = goDBEngine()
        moDB = Nothing
        mrsData = Nothing
        ' Restores only the cache, so a deserialized instance is always memory-only, with no path
        ' or connection.
        mcolData = CType(oData.GetValue("mcolData", GetType(SortedList(Of String, SortedList))), SortedList(Of String, SortedList))

    End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        ' Only mcolData is written; the path, table, password and connection are not serialized.
        oData.AddValue("mcolData", mcolData, GetType(SortedList))
    End Sub

    Public Sub New(ByVal sPath As String, ByVal sTable As String)
        ' This is necessary b/c of the New(string, string, string) constructor
        MyBase.New()
        Initialize(sPath, sTable)
    End Sub

    ''' <summary>
    ''' Goes straight to Init with the given engine, so unlike the two-argument form the file must
    ''' already exist.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sTable As String, ByVal oDBEngine As DBEngine)
        ' This is necessary b/c of the New(string, string, string) constructor
        MyBase.New()
        Initialize(sPath, sTable, "", Nothing, oDBEngine)
    End Sub

    ''' <summary>
    ''' Creates the file if it is missing, then opens it with sPassword.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String)
        MyBase.New()
        Initialize(sPath, sTable, sPassword)
    End Sub


    ''' <summary>
    ''' Borrows oDB and uses sPath only when oDB is Nothing, in which case the file must already
    ''' exist.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub New(ByVal sPath As String, ByVal sTable As String, ByVal oDB As Database)
        MyBase.New()
        Initialize(sPath, sTable, vbNullString, oDB, goDBEngine)
    End Sub
    ''' <summary>
    ''' Same as above, with sPassword used only when oDB is Nothing.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub New(ByVal sPath As String, ByVal sTable As String, ByVal sPassword As String, ByVal oDB As Database)
        MyBase.New()
        Initialize(sPath, sTable, sPassword, oDB, goDBEngine)
    End Sub

End Class
