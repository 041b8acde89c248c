''' <summary>
''' Holds one CTimeZone per enuNSTimeZone value in a fixed array indexed by the id, 0..74. Slot 0 is
''' the reference when matching the system zone.
''' </summary>
Friend Class CTimeZonesManager
    Implements CallaRo.INSTimeZoneMgr


    '--- database location CONSTANTS
    Private Const TZ_REG_KEY_NT As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Time Zones\"
    Private Const TZ_REG_KEY_9x As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Time Zones\"
    Private Const msJET As String = "Provider=Microsoft.JET.OLEDB.4.0; Data Source="

    '-----------------------------------
    '--- members
    Private maoTimeZones(74) As CTimeZone
    Private masTimeZones(74, 3) As String
    Private mnSystemTimeZone As CallaRo.enuNSTimeZone '= TZ id

    '-----------------------------------
    '--- initialization
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' When oTimeZoneDb is Nothing, InitializeInternal opens and closes its own connection to
    ''' sTimeZoneDb.
    ''' </summary>
    Public Sub InitializeADO(ByVal oTimeZoneDb As PelviLix.CADOConnection, ByVal sTimeZoneDb As String)
        InitializeInternal(oTimeZoneDb, sTimeZoneDb)
    End Sub

    Public Sub Terminate()

    End Sub

    '-----------------------------------
    '--- properties
    'SystemTimeZone
    Public ReadOnly Property SystemTimeZone() As CallaRo.enuNSTimeZone
        Get
            SystemTimeZone = mnSystemTimeZone
        End Get
    End Property

    'TimeZone()
    Public ReadOnly Property TimeZone(ByVal nTZId As CallaRo.enuNSTimeZone) As CallaRo.INSTimeZone Implements CallaRo.INSTimeZoneMgr.TimeZone
        Get
            ' The id is used directly as an array index. Values past 74 throw, and ids never
            ' loaded return Nothing.
            TimeZone = maoTimeZones(nTZId)
        End Get
    End Property

    ''' <summary>
    ''' The setter lets callers override the detected system zone.
    ''' </summary>
    Private Property CallaRo_INSTimeZoneMgr_SystemTimeZone() As CallaRo.enuNSTimeZone Implements CallaRo.INSTimeZoneMgr.SystemTimeZone
        Get
            CallaRo_INSTimeZoneMgr_SystemTimeZone = mnSystemTimeZone
        End Get
        Set(ByVal Value As CallaRo.enuNSTimeZone)
            mnSystemTimeZone = Value
        End Set
    End Property

    Public Function DateInDaylightRange(ByVal nTZId As CallaRo.enuNSTimeZone, ByVal dtDate As Date) As Boolean
        DateInDaylightRange = maoTimeZones(nTZId).DateInDaylightRange(dtDate)
    End Function


    '-----------------------------------
    '--- methods
    'FillControl() -- add the time zones values into
    '                 the control (control must be an
    '                 Listbox or Combobox with the style
    '                 property set to Dropdownlist)
    Public Sub FillControl(ByVal oControl As Object, ByVal eTZSelect As CallaRo.enuNSTimeZone)

        Dim oTZ As CTimeZone
        Dim nLast As Integer
        Dim i As Integer

        ' Only a ListBox or ComboBox is filled; any other control is left unchanged.
        If TypeOf oControl Is System.Windows.Forms.ListBox Then

            With CType(oControl, System.Windows.Forms.ListBox)

                'clear the control
                .Items.Clear()
                .SelectedIndex = -1

                nLast = 0
                ' Slot 0 is not listed. nLast is the list position; unloaded slots are skipped.
                For i = 1 To 74

                    'get the zone
                    oTZ = maoTimeZones(i)

                    'and display it
                    If oTZ IsNot Nothing Then
                    .Items.Add(New PelviLix.modAppUtils.ListItem(oTZ.Id, oTZ.DisplayName))
                    ' If no zone matches eTZSelect, the selection stays at -1.
                    If oTZ.Id = eTZSelect Then .SelectedIndex = nLast
                    nLast = nLast + 1
                    End If

                Next i

            End With

        ElseIf TypeOf oControl Is System.Windows.Forms.ComboBox Then

            With CType(oControl, System.Windows.Forms.ComboBox)

                'clear the control
                .Items.Clear()
                .SelectedIndex = -1

                nLast = 0
                For i = 1 To 74

                    'get the zone
                    oTZ = maoTimeZones(i)

                    'and display it
                    If oTZ IsNot Nothing Then
                    .Items.Add(New PelviLix.modAppUtils.ListItem(oTZ.Id, oTZ.DisplayName))
                    If oTZ.Id = eTZSelect Then .SelectedIndex = nLast
                    nLast = nLast + 1
                    End If

                Next i

            End With

        Else

        End If

    End Sub

    '-----------------------------------
    '--- conversion functions
    'ConvertDate() -- convert a date between 2 time zones
    '                 (consider DST value too)
    Public Function ConvertDate( _
        ByVal dDate As Date, _
        ByVal nTZFrom As CallaRo.enuNSTimeZone, _
        ByVal nTZTo As CallaRo.enuNSTimeZone, _
        Optional ByVal bUseDST As Boolean = False) As Date

        'validate input
        If nTZFrom = nTZTo Then
            ' Equal ids return the input without touching the array.
            ConvertDate = dDate
            Exit Function
        End If

        Return maoTimeZones(nTZFrom).ConvertDateTo(dDate, maoTimeZones(nTZTo), bUseDST)

    End Function

    'InitializeInternal() -- is used internally to initialize the class;
    '                        validates if the TimeZone info is in the registry
    '                        and loads the necessary info
    Private Sub InitializeInternal(ByVal oDb As PelviLix.CADOConnection, ByVal sTimeZoneDb As String)

        Dim oTZ As CTimeZone
        Dim sKey As String
        Dim sFieldName As String
        Dim nId As CallaRo.enuNSTimeZone
        Dim nOSIndex As enuOSIndex
        Dim i As Integer

        Dim fFindData As WIN32_FIND_DATA
        Dim lResult As Integer
        Dim ftUpdate As FILETIME
        Dim tUpdateLocal As SYSTEMTIME
        Dim sLastMod As String = ""
        Dim rsTimeZone As System.Data.OleDb.OleDbDataReader
        Dim sSQL As String
        Dim lStep As Integer
        Dim bConnectionOpen As Boolean

        ' Every failure is logged and swallowed, leaving the array filled up to the failing row.
        ' Callers never see an exception.
        Try

            'initialize
            mnSystemTimeZone = CallaRo.enuNSTimeZone.nsName_Local
            ' lStep only tags the log message with the stage reached.
            lStep = 1
            ' A connection is opened only when none is passed, and bConnectionOpen makes Finally
            ' close just that one.
            If oDb Is Nothing Then
                oDb = New PelviLix.CADOConnection()
                oDb.Open(PelviLix.CADOConnection.FormatDSNJET(sTimeZoneDb))
                bConnectionOpen = True
            End If

            'define a data recordset
            lStep = 2
            sSQL = "SELECT * FROM TimeZoneInfo " & _
                "ORDER BY TimeZoneId ASC"
            rsTimeZone = oDb.GetDataReaderEx(sSQL)

            'add the Local time zone which is not supported in the database
            lStep = 3
            ' The local zone is not in the database and comes from the API. A failure here aborts
            ' the whole load.
            oTZ = New CTimeZone
            oTZ.LoadFromRegistry(CallaRo.enuNSTimeZone.nsName_Local, "")
            maoTimeZones(CallaRo.enuNSTimeZone.nsName_Local) = oTZ

            'determine the operating system used & calculate the recordset fieldname to be used
            'in order to obtain the key of this os version: this is more compatible with the
            'next version of Windows
            lStep = 4
            ' The OS version picks both the registry root and the database column that holds each
            ' zone's subkey name for that OS.
            Select Case GetOSVersion()
                Case enuOSVersion.enuWin95, enuOSVersion.enuWin98, enuOSVersion.enuWinMe, _
                     enuOSVersion.enuWin9x
                    'win95 specific code
                    nOSIndex = enuOSIndex.enuOSWin9x
                    sKey = TZ_REG_KEY_9x
                    sFieldName = "RegIDWIN9X"
                Case enuOSVersion.enuWinNT351, enuOSVersion.enuWinNT40, enuOSVersion.enuWinNTx
                    'windows NT specific code
                    nOSIndex = enuOSIndex.enuOSWinNT
                    sKey = TZ_REG_KEY_NT
                    sFieldName = "RegIDWINNT"
                Case enuOSVersion.enuWin2000, enuOSVersion.enuWinXP, enuOSVersion.enuWinServer2003
                    'win2K specific code
                    nOSIndex = enuOSIndex.enuOSWin2K
                    sKey = TZ_REG_KEY_NT
                    sFieldName = "RegIDWIN2K"
                Case enuOSVersion.enuWinVista
                    nOSIndex = enuOSIndex.enuOSWin2K
                    sKey = TZ_REG_KEY_NT
                    sFieldName = "RegIDVISTA"
                ' Unknown versions use the NT root and the RegIDVISTA column.
                Case Else
                    'default to 2K if not running old Windows
                    CallaRo.modOTError.Log("CTimeZoneManager.Initialize: Invalid/not supported operating system detected. Using Vista key settings.")
                    nOSIndex = enuOSIndex.enuOSWin2K
                    sKey = TZ_REG_KEY_NT
                    sFieldName = "RegIDVISTA"
            End Select

            'now get each time zone and store it on the appropiate key
            lStep = 5
            ' Ordinals are resolved once, so a missing column throws before any row is read.
            Dim nTZId As Integer = rsTimeZone.GetOrdinal("TimeZoneId")
            Dim nDefault As Integer = rsTimeZone.GetOrdinal("DefaultTimeZone")
            Dim nReg As Integer = rsTimeZone.GetOrdinal(sFieldName)
            Do While rsTimeZone.Read()

                'create the TZ information
                oTZ = New CTimeZone

                'Time zone Id
                nId = rsTimeZone.GetInt32(nTZId)
                lStep = 6
                oTZ.DefaultTimeZone = rsTimeZone.GetBoolean(nDefault)

                'and initialize the TZ object in an array
                'Values are corrupted in database for new MSI installation; for that reason, the information for 
                'setting the value for the time zone id was being lost. This was a critical condition and the settings were lost
                'because, the storage of the CTimeZone object is an array of time zone values based on the enuNSTimeZone values (meaning index).
                'Hence, if the time zone id is irresolvable (i.e. < 0 or > 74), skip recording the time zone.
                lStep = 7
                ' The registry is tried first. The database row is used only when the key or its
                ' TZI value is missing.
                If oTZ.LoadFromRegistry(nId, sKey & rsTimeZone.GetString(nReg)) = False Then
                    'could not load values from registry
                    lStep = 8
                    oTZ.LoadFromRecordset(rsTimeZone)
                    lStep = 9
                    lStep = 10
                End If
                ' Ids outside nsName_Local..74 would index past the array, so they are loaded but
                ' not stored. A duplicate id keeps the last row read.
                If nId >= CallaRo.enuNSTimeZone.nsName_Local And _
                   nId <= 74 Then
                    maoTimeZones(nId) = oTZ
                End If
                lStep = 11
            Loop

            'return the time zone id
            lStep = 12
            ' The lowest-indexed zone whose standard name matches slot 0's, ignoring case, becomes
            ' the system zone. Entries whose Id is 0 are skipped.
            For i = LBound(maoTimeZones) To UBound(maoTimeZones)
                If maoTimeZones(i) IsNot Nothing AndAlso CType(maoTimeZones(i).Id, Integer) <> 0 Then
                    If StrComp(maoTimeZones(i).StandardName, maoTimeZones(0).StandardName, CompareMethod.Text) = 0 Then
                        mnSystemTimeZone = maoTimeZones(i).Id
                        Exit For
                    End If
                End If
            Next i

            'verify if could not identify the local
            If mnSystemTimeZone = 0 Then CallaRo.modOTError.Log("CTimeZoneManager.InitilizeInternal: Failed to identify the system time zone")

        Catch oEX As Exception

            CallaRo.modOTError.Log("CTimeZonesManager.InitilizeInternal: Step=" & lStep & ", Error=" & oEX.Message)

            'try to get the last modification date
            lResult = FindFirstFile(sTimeZoneDb, fFindData)
            If lResult <> -1 Then
                FindClose(lResult)
                FileTimeToLocalFileTime(fFindData.ftLastWriteTime, ftUpdate)
                FileTimeToSystemTime(ftUpdate, tUpdateLocal)
                sLastMod = tUpdateLocal.wMonth & "/" & _
                           tUpdateLocal.wDay & "/" & _
                           tUpdateLocal.wYear & " " & _
                           Format(tUpdateLocal.wHour, "00") & ":" & _
                           Format(tUpdateLocal.wMinute, "00") & ":" & _
                           Format(tUpdateLocal.wSecond, "00")
            Else
                sLastMod = "N/A"
            End If

            'trace error
            CallaRo.modOTError.Log("CTimeZonesManager.InitilizeInternal: Step=" & lStep & ", " & _
                "Database=" & sTimeZoneDb & ", " & _
                "LastModified=" & sLastMod)
            CallaRo.modOTError.LogError(oEX, Err.Number, Err.Description, False)

        Finally
            ' The reader is closed even after an error.
            If rsTimeZone IsNot Nothing Then rsTimeZone.Close()

            If bConnectionOpen Then
                If oDb IsNot Nothing Then oDb.Close()
            End If
        End Try

    End Sub

    '-----------------------------------
    '--- methods
    Private Function CallaRo_INSTimeZoneMgr_ConvertDate(ByVal dDate As Date, ByVal nTZFrom As CallaRo.enuNSTimeZone, ByVal nTZTo As CallaRo.enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements CallaRo.INSTimeZoneMgr.ConvertDate
        Return Me.ConvertDate(dDate, nTZFrom, nTZTo, bUseDST)
    End Function

    Public Function ConvertDateToUTC(ByVal dDate As Date, ByVal nTZFrom As CallaRo.enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements CallaRo.INSTimeZoneMgr.ConvertDateToUTC

        Return maoTimeZones(nTZFrom).ConvertDateToUTC(dDate, bUseDST)

    End Function
    Public Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As CallaRo.enuNSTimeZone, ByVal bUseDST As Boolean) As Date Implements CallaRo.INSTimeZoneMgr.ConvertDateFromUTC
        Return maoTimeZones(nTZTo).ConvertDateFromUTC(dUTCDate, bUseDST)
    End Function

    Private Function CallaRo_INSTimeZoneMgr_GetTimeZoneDisplayName(ByVal nTimeZoneId As CallaRo.enuNSTimeZone) As String Implements CallaRo.INSTimeZoneMgr.GetTimeZoneDisplayName
        ' An unloaded slot gives an empty name, but an id beyond 74 still throws.
        If maoTimeZones(nTimeZoneId) IsNot Nothing Then
            Return maoTimeZones(nTimeZoneId).DisplayName
        Else
            Return ""
        End If
    End Function

    '-----------------------------------
    '--- enumerations
    Private Enum enuOSIndex
        ''' <summary>
        ''' enuOSFirst and enuOSWin9x share the value 0.
        ''' </summary>
        enuOSFirst = 0
        enuOSWin9x = 0
        enuOSWinNT = 1
        enuOSWin2K = 2
        enuOSVista = 3
        enuOSLast = enuOSVista
    End Enum

End Class
