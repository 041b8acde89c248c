' Shared helpers around the DAO databases: fixed file paths built from UserAppPath, stored login
' values read from the OT database's INI table, table lookups, moving binary field data through
' memory streams, applying a sort string to a grid, and trimming dates to whole seconds. The
' private constructor leaves the class usable only through its shared members.
Option Compare Text

Imports dao
Imports C1.Win.C1TrueDBGrid
Imports System.IO
Imports PelviLix
Imports PelviLix.modAppUtils

Public Class CDBUtils
    Private Const CHUNK_SIZE As Integer = 16384

    Private Const INI_SECTION_DATA_SETTINGS As String = "Data Settings"
    Private Const INI_ITEM_OMNIDATA As String = "OmniData"

    Private Sub New()
    End Sub

    Public Shared Function OTDBPath() As String
        OTDBPath = UserAppPath & "\OT.otd"
    End Function

    Public Shared Function BrokerageDBPath() As String
        BrokerageDBPath = UserAppPath & "\Brokerage\Brokerage.otd"
    End Function

    Public Shared Function ProfileDBPath(ByVal sProfile As String) As String
        ProfileDBPath = UserAppPath & "\Profiles\" & sProfile & ".otp"
    End Function

    Public Shared Function INITableName() As String
        INITableName = "INI"
    End Function

    Public Shared Function WebINIPath() As String
        WebINIPath = "\Database\OTWeb.INI"
    End Function

    ''' <summary>
    ''' Both values come from the Data Settings section of the INI table in the OT database, and an
    ''' absent entry yields an empty string. The CIni instance is disposed before returning.
    ''' </summary>
    Public Shared Sub GetNSLogin(ByRef sDalrizaID As String, ByRef sPassword As String)
        Dim oIni As CIni

        oIni = New CIni(OTDBPath, INITableName)

        sDalrizaID = oIni.LoadData(INI_SECTION_DATA_SETTINGS, "OmniData_txtUserIDTS", "")
        sPassword = oIni.LoadData(INI_SECTION_DATA_SETTINGS, "OmniData_txtPasswordTS", "")
        oIni.Dispose()
    End Sub

    <CLSCompliant(False)> Public Shared Function TableExists(ByVal oDB As Database, ByVal sTableName As String) As Boolean
        Dim nLbl As Integer

        ' Linear scan over TableDefs. StrComp is case-insensitive under Option Compare Text, and
        ' the function returns False, its default value, when no name matches or there are no
        ' tables.
        For nLbl = 0 To oDB.TableDefs.Count - 1
            If StrComp(CType(oDB.TableDefs(nLbl), TableDef).Name, sTableName) = 0 Then
                TableExists = True
                Exit For
            End If
        Next nLbl
    End Function

    <CLSCompliant(False)> Public Shared Function ReadBinaryData(ByVal oField As Field) As BinaryReader
        Dim byData() As Byte = Nothing
        Dim nDataSize As Integer
        Dim oBinaryStream As MemoryStream
        Dim oReader As BinaryReader

        ' A null or DBNull field yields Nothing instead of a reader, so callers must check the
        ' result.
        If IsDBNull(oField.Value) Or oField.Value Is Nothing Then
            ReadBinaryData = Nothing
        Else
            nDataSize = oField.FieldSize
            ' The whole value is fetched in one GetChunk from offset 0, sized by FieldSize. The
            ' reader wraps a stream over that array, and the caller owns it.
            byData = oField.GetChunk(0, nDataSize)
            oBinaryStream = New MemoryStream(byData)
            oReader = New BinaryReader(oBinaryStream)
            ReadBinaryData = oReader
        End If
    End Function

    <CLSCompliant(False)> Public Shared Sub AppendBinaryData(ByVal oStream As MemoryStream, ByVal oField As Field)
        Dim byData() As Byte
        Dim nChunkSize As Integer

        nChunkSize = CHUNK_SIZE
        ' The stream is rewound first, so all of its content is appended whatever its position
        ' was, and its position ends at Length.
        oStream.Position = 0
        While (oStream.Position < oStream.Length)
            ' The last chunk is shortened to the bytes left: 40000 bytes go in as 16384, 16384 and
            ' 7232.
            If (oStream.Position + nChunkSize > oStream.Length) Then
                nChunkSize = CInt(oStream.Length - oStream.Position)
            End If
            ReDim byData(0 To nChunkSize - 1)
            oStream.Read(byData, 0, nChunkSize)
            oField.AppendChunk(byData)
        End While
    End Sub

    Public Shared Sub SetSort(ByVal sSort As String, ByVal oGrid As C1TrueDBGrid)
        Dim nSortDir As SortDirEnum
        Dim sColName As String

        If sSort Is Nothing Then Exit Sub
        If sSort.Length = 0 Then Exit Sub

        If InStr(sSort.ToUpper(), "DESC") > 0 Then
            nSortDir = SortDirEnum.Descending
            sColName = Replace(sSort, " Desc", "")
        Else
            nSortDir = SortDirEnum.Ascending
            sColName = Replace(sSort, " Asc", "")
        End If
        sColName = Replace(sColName, "[", "")
        sColName = Replace(sColName, "]", "")
        ' Looks the column up by display name in the first split and sets the grid's own
        ' SortDirection, unlike CCustomSort, which tracks direction in DataColumn.Tag.
        oGrid.Splits(0).DisplayColumns.Item(sColName).DataColumn.SortDirection = nSortDir
    End Sub

    Public Shared Function CleanDate(ByVal dDate As Date) As Date
        ' Rebuilding from year through second drops fractional seconds, so 10:15:30.750 becomes
        ' 10:15:30.000; the result's Kind is Unspecified.
        CleanDate = New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)
    End Function
End Class
