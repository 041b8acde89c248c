' Shared helpers and globals for the program: string cleanup (cutting at the first null character
' and trimming, substring replacement, quote escaping for SQL text), a file-attribute read that
' falls back to Normal on error, ADOX schema checks and column creation over an ADODB connection,
' and US-style date formatting for SQL text. TableExists, FieldExists and AddField each build a
' fresh ADOX catalog bound to the given connection, so each call sees the schema as it is at that
' moment. AddField uses DateFormatToUS for date defaults given as strings. goTZMgr is read through
' the trade-period manager on every access.
Option Strict On
'---------------------------------------------------------------------------------------
' Module    : modGeneral
' Date      : 5/19/2010
'---------------------------------------------------------------------------------------

Imports System.Text

Module modGeneral
#Region " General "

    Public goAsciiEnconding As New ASCIIEncoding()

    Public gsPath As String
    Public goMouse As CallaRo.INSMouse

    ' The program's time-zone manager, which its trade-period manager holds
    Public ReadOnly Property goTZMgr As CallaRo.INSTimeZoneMgr
        Get
            ' The null-conditional operator makes this return Nothing, rather than throw, while
            ' the trade-period manager is not yet set.
            Return PelviLix.modUtilityMain.goTradePeriodMgr?.TimeZoneMgr
        End Get
    End Property

    Public gbTestCLSDalriza As Boolean

    Public Function CString2VB(ByVal s1 As String) As String
        '------------------------------------------------------------------------------------------------------------
        ' Little fun! If C++ pass a BSTR as [in] parameter, you will find some garbage in the rest of the string.
        ' It is necessary to cut to the irst VBNULL.
        ' 2. Sometimes trailing and leading blanks are a real hassle.
        '------------------------------------------------------------------------------------------------------------
        Dim n As Integer
        ' InStr is 1-based, so for "AB" & vbNullChar & "xyz" n is 3 and Left$ keeps the two
        ' characters before the null.
        n = InStr(s1, vbNullChar)
        If n > 0 Then
            s1 = Left$(s1, n - 1)
        End If

        CString2VB = Trim$(s1)

    End Function

    Public Function SafeGetAttr(ByVal sPath As String) As FileAttribute

        Try

            ' Set first so the function still returns Normal when GetAttr throws, since the Catch
            ' only clears the error.
            SafeGetAttr = FileAttribute.Normal

            SafeGetAttr = GetAttr(sPath)

        Catch ex As Exception

            Err.Clear()

        End Try

    End Function

    ''' <summary>
    ''' Replaces every occurrence in either mode. With bAll True the search restarts at position 1
    ''' after each replacement, and the counter stops it after 200 rescans. With bAll False the
    ''' search resumes just past the inserted text, so the replacement itself is never rescanned.
    ''' </summary>
    Public Sub ReplaceChar(ByRef sStr As String, ByVal sChar As String, ByVal sReplace As String, ByVal nCompareMode As CompareMethod,
                           ByVal bAll As Boolean)

        Dim nPos As Integer

        Dim i As Integer
        Dim sNewStr As String

        i = 0

        nPos = InStr(1, sStr, sChar, nCompareMode)
        Do While nPos > 0 And i < 200

            ' Example: sStr "a'b", sChar "'", sReplace "''" gives nPos 2, then "a" & "''" & "b" =
            ' "a''b"; the next search starts at 4 and finds nothing.
            sNewStr = Left$(sStr, nPos - 1)
            sNewStr = sNewStr & sReplace
            sNewStr = sNewStr & Mid$(sStr, nPos + Len(sChar))

            sStr = sNewStr

            If bAll = True Then
                nPos = InStr(1, sStr, sChar, nCompareMode)
                i = i + 1
            Else
                nPos = InStr(nPos + Len(sReplace), sStr, sChar, nCompareMode)
            End If

        Loop

    End Sub

    Public Function SQLFixup(ByVal sStr As String) As String

        ' Ends the quoted literal, appends the character code and reopens it, so O'Neil becomes O'
        ' & Chr(39)  & 'Neil. Quotes are handled before pipes, so the apostrophes that the pipe
        ' pass inserts are not escaped again.
        ReplaceChar(sStr, "'", "' & Chr(39)  & '", CompareMethod.Binary, False)
        ReplaceChar(sStr, "|", "' & Chr(124)  & '", CompareMethod.Binary, False)

        SQLFixup = sStr

    End Function

    Public Function TableExists(ByVal oConnection As ADODB.Connection, ByVal sTable As String) As Boolean

        Dim oCatalog As New ADOX.Catalog

        Dim i As Integer

        oCatalog.let_ActiveConnection(oConnection)

        ' The name match ignores case, and the result stays False when no table matches.
        For i = 0 To oCatalog.Tables.Count - 1
            If StrComp(oCatalog.Tables.Item(i).Name, sTable, CompareMethod.Text) = 0 Then
                TableExists = True
                Exit For
            End If
        Next i

    End Function

    Public Function FieldExists(ByVal oConnection As ADODB.Connection, ByVal sTable As String, ByVal sField As String) As Boolean

        Dim oCatalog As New ADOX.Catalog

        Dim i As Integer
        Dim j As Integer

        oCatalog.let_ActiveConnection(oConnection)

        For i = 0 To oCatalog.Tables.Count - 1
            If StrComp(oCatalog.Tables.Item(i).Name, sTable, CompareMethod.Text) = 0 Then
                ' Columns are read through the table found by the name sTable, and the field match
                ' ignores case.
                For j = 0 To oCatalog.Tables.Item(sTable).Columns.Count - 1
                    If StrComp(oCatalog.Tables.Item(sTable).Columns.Item(j).Name, sField, CompareMethod.Text) = 0 Then
                        FieldExists = True
                        Exit Function
                    End If
                Next j
            End If
        Next i

    End Function

    Public Sub AddField(ByVal oConnection As ADODB.Connection, ByVal sTable As String, ByVal sFieldName As String, ByVal nType As ADODB.DataTypeEnum,
                        ByVal bNullable As Boolean, ByVal bAllowZeroLength As Boolean, ByVal vDefault As Object, ByVal sDescription As String)

        Dim oCatalog As New ADOX.Catalog
        Dim oColumn As New ADOX.Column

        oCatalog.let_ActiveConnection(oConnection)

        'New ADOX column
        oColumn.ParentCatalog = oCatalog
        oColumn.Name = sFieldName
        oColumn.Type = CType(nType, ADOX.DataTypeEnum)
        oColumn.Properties("Description").Value = sDescription
        oColumn.Properties("Nullable").Value = bNullable
        oColumn.Properties("Jet OLEDB:Allow Zero Length").Value = bAllowZeroLength
        ' A date default given as a string goes through CDate, which uses the current culture, and
        ' is then rewritten in US form. A default already typed as Date falls through to the Else
        ' branch unchanged.
        If nType = ADODB.DataTypeEnum.adDate And TypeOf vDefault Is String Then
            oColumn.Properties("Default").Value = DateFormatToUS(CDate(vDefault))
        ElseIf nType = ADODB.DataTypeEnum.adBoolean Then
            oColumn.Properties("Default").Value = CBool(vDefault)
        Else
            oColumn.Properties("Default").Value = vDefault
        End If

        oCatalog.Tables.Item(sTable).Columns.Append(oColumn, ADOX.DataTypeEnum.adVarWChar, 0)

    End Sub

    ''' <summary>
    ''' Months, days, hours, minutes and seconds are padded to two digits, and Hour gives 0 to 23,
    ''' so 5 March 2010 at 2:07:09 PM becomes "03/05/2010 14:07:09".
    ''' </summary>
    Public Function DateFormatToUS(ByVal dDate As Date) As String
        '-------------------------------------------------------------------------------
        ' mm/dd/yyyy 
        ' This function is used to format dates for inclusion in SQL statement. ODBC(MSDE) does not properly
        ' handle dates with locale information (international settings in regional settings). It is possible
        ' to force the locale value for a query to prevent the problem with having to change the regional 
        ' \settings, and this would allow a standard format, however, since it is difficult to trouble-shoot, 
        ' and not ahrd to format the date in code, the following function is used.
        '-------------------------------------------------------------------------------

        Return Format$(Month(dDate), "00") & "/" & Format$(Microsoft.VisualBasic.DateAndTime.Day(dDate), "00") & "/" &
            Format$(Year(dDate), "0000") & " " & Format$(Hour(dDate), "00") & ":" & Format$(Minute(dDate), "00") & ":" & Format$(Second(dDate), "00")

    End Function

#End Region

#Region " Structures "

    ''' <summary>
    ''' Being a Structure, assigning it copies every field, so changes to a copy do not reach the
    ''' original.
    ''' </summary>
    Public Structure FileImportSettings

        Public sSymbol As String
        Public sCountry As String
        Public sExchange As String

        Public nSymType As CallaRo.enuSymbolType
        Public nPeriod As CallaRo.enuPeriodicity
        Public nCompression As Short

        Public nTimeZoneID As CallaRo.enuNSTimeZone

        Public bSingleFile As Boolean

        Public sFileFullName As String

        Public sDirectoryName As String
        Public bCombineFiles As Boolean

        Public bPartialFile As Boolean
        Public dFromDate As Date
        Public dToDate As Date

    End Structure

    ''' <summary>
    ''' Like FileImportSettings, this is a value type, so assigning it copies every field and a copy
    ''' can be changed without touching the original.
    ''' </summary>
    Public Structure FileImportAdvancedSettings

        Public sFileHeader As String
        Public nTimeZoneID As CallaRo.enuNSTimeZone

        Public sDecimalDelimiter As String
        Public sGroupingSym As String

        Public bBarTimeAtOpen As Boolean
        Public sSeparator As String
        Public sDateFormat As String
        Public bAutoDetectDate As Boolean

    End Structure

#End Region

End Module
