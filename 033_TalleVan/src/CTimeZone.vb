''' <summary>
''' One zone's offsets and daylight rules. Biases are minutes with UTC = local + bias, so a zone
''' five hours behind UTC has Bias 300, and a DaylightBias of -60 makes the summer offset 240.
''' </summary>
Friend Class CTimeZone
    Implements CallaRo.INSTimeZone

    '-----------------------------------
    '--- members
    Private Const TIME_ZONE_ID_INVALID As Integer = -1
    Private mbSupportDaylight As Boolean
    Private mdBias As Double
    Private mdStandardBias As Double
    Private mdDaylightBias As Double
    Private mtStandardDate As SYSTEMTIME
    Private mtDaylightDate As SYSTEMTIME
    Private msDisplayName As String
    Private msStandardName As String
    Private msDaylightName As String
    Private mbDefault As Boolean
    Private meId As CallaRo.enuNSTimeZone


    '-----------------------------------
    '--- API declarations
    <System.Runtime.InteropServices.DllImport("kernel32", _
        SetLastError:=True, _
        CharSet:=System.Runtime.InteropServices.CharSet.Ansi, _
        ExactSpelling:=True, _
        EntryPoint:="GetTimeZoneInformation")> _
    Private Shared Function GetTimeZoneInformation(ByRef lpTimeZoneInformation As TIME_ZONE_INFORMATION) As Integer
    End Function


    '-----------------------------------
    '--- constructor
    Public Sub New()
        MyBase.New()
    End Sub

    '-----------------------------------
    '--- properties
    'Id
    Public ReadOnly Property Id() As CallaRo.enuNSTimeZone Implements CallaRo.INSTimeZone.Id
        Get
            Id = meId
        End Get
    End Property

    'DisplayName()
    Public ReadOnly Property DisplayName() As String
        Get
            DisplayName = msDisplayName
        End Get
    End Property

    'StandardName()
    Public ReadOnly Property StandardName() As String
        Get
            StandardName = msStandardName
        End Get
    End Property

    'DaylightName()
    Public ReadOnly Property DaylightName() As String
        Get
            DaylightName = msDaylightName
        End Get
    End Property

    'SupportDaylight
    Public ReadOnly Property SupportDaylight() As Boolean
        Get
            SupportDaylight = mbSupportDaylight
        End Get
    End Property

    'StandardStartDate()
    Default Public ReadOnly Property StandardStartDate(ByVal nYear As Integer) As Date
        Get
            ' The stored rule usually has no year, so it is expanded for nYear on every call. This
            ' is the default property, so tz(nYear) reads it.
            StandardStartDate = DateFromSystemTime(mtStandardDate, nYear)
        End Get
    End Property

    'DaylightStartDate()
    Public ReadOnly Property DaylightStartDate(ByVal nYear As Integer) As Date
        Get
            DaylightStartDate = DateFromSystemTime(mtDaylightDate, nYear)
        End Get
    End Property

    'Bias()
    Public ReadOnly Property Bias() As Double Implements CallaRo.INSTimeZone.Bias
        Get
            Bias = mdBias
        End Get
    End Property

    'DiffGMT()
    Public ReadOnly Property DiffGMT() As Double Implements CallaRo.INSTimeZone.DiffGMT
        Get
            ' Hours east of UTC as a fraction: Bias 300 gives -5 and Bias -330 gives 5.5.
            DiffGMT = -mdBias / 60
        End Get
    End Property

    'StandardBias()
    Public ReadOnly Property StandardBias() As Double Implements CallaRo.INSTimeZone.StandardBias
        Get
            StandardBias = mdStandardBias
        End Get
    End Property

    'DaylightBias()
    Public ReadOnly Property DaylightBias() As Double Implements CallaRo.INSTimeZone.DaylightBias
        Get
            DaylightBias = mdDaylightBias
        End Get
    End Property

    'DefaultTimeZone
    Public Property DefaultTimeZone() As Boolean
        Get
            Return mbDefault
        End Get
        Set(ByVal Value As Boolean)
            mbDefault = Value
        End Set
    End Property


    '-----------------------------------
    '--- methods
    'DateInDaylightRange() -- test if date is within the daylight time
    Public Function DateInDaylightRange(ByVal dDate As Date) As Boolean Implements CallaRo.INSTimeZone.DateInDaylightRange
        Dim dStdStart As Date
        Dim dDltStart As Date
        Dim nYear As Integer

        DateInDaylightRange = False
        ' A zone without daylight rules is never in daylight.
        If Not mbSupportDaylight Then Exit Function

        ' Both transitions come from dDate's own year and are compared with dDate as a local
        ' wall-clock time.
        nYear = Year(dDate)
        dDltStart = DaylightStartDate(nYear)
        dStdStart = StandardStartDate(nYear)
        ' When daylight starts earlier in the calendar year than standard time, daylight is the
        ' span between the two. Otherwise it wraps the year end and is everything outside the
        ' standard span.
        If dDltStart < dStdStart Then
            'Northern Hemisphere
            DateInDaylightRange = (dDate >= dDltStart) And (dDate < dStdStart)
        Else
            'Southern Hemisphere
            DateInDaylightRange = Not ((dDate >= dStdStart) And (dDate < dDltStart))
        End If

        Exit Function

    End Function

    'ConvertDateTo()
    Public Function ConvertDateTo( _
        ByVal dDate As Date, _
        ByVal oTimeZoneTo As CallaRo.INSTimeZone, _
        ByVal bUseDST As Boolean) As Date Implements CallaRo.INSTimeZone.ConvertDateTo

        Dim dDst As Date

        ' The same zone returns dDate untouched and skips the bias arithmetic and FixDate.
        If oTimeZoneTo.Id = meId Then
            ConvertDateTo = dDate
            Exit Function
        End If

        'calculate the UTC time for date
        'Curr = Oth + (current_bias) + (DST_bias)
        'Oth = Curr - (current_bias) - (DST_bias)
        If bUseDST Then
            ' Adding the bias, plus the daylight bias in summer, turns local time into UTC. With
            ' Bias 300 and DaylightBias -60, 10:00 in daylight gives 14:00 UTC.
            If DateInDaylightRange(dDate) Then
                dDst = dDate.AddMinutes(Bias + DaylightBias)
            Else
                dDst = dDate.AddMinutes(Bias)
            End If
        Else
            dDst = dDate.AddMinutes(Bias)
        End If

        'calculate local time for Destination time zone
        'Curr = Oth + (current_bias) + (DST_bias)
        'Curr = UTC + (othr_bias) + (DST_bias)
        If bUseDST Then
            ' The destination's daylight test uses dDate as passed, not the converted time.
            ' Subtracting its bias turns UTC into the destination's local time.
            If oTimeZoneTo.DateInDaylightRange(dDate) Then
                dDst = dDst.AddMinutes(-(oTimeZoneTo.Bias + oTimeZoneTo.DaylightBias))
            Else
                dDst = dDst.AddMinutes(-oTimeZoneTo.Bias)
            End If
        Else
            dDst = dDst.AddMinutes(-oTimeZoneTo.Bias)
        End If

        ConvertDateTo = FixDate(dDst)

    End Function

    'ConvertDateFrom()
    Public Function ConvertDateFrom( _
        ByVal dDate As Date, _
        ByVal oTimeZoneFrom As CallaRo.INSTimeZone, _
        ByVal bUseDST As Boolean) As Date Implements CallaRo.INSTimeZone.ConvertDateFrom

        Dim dDst As Date

        'are the same time zones
        If oTimeZoneFrom.Id = meId Then
            ConvertDateFrom = dDate
            Exit Function
        End If

        'calculate the UTC time for date
        'Curr = Oth + (current_bias) + (DST_bias)
        'Oth = Curr - (current_bias) - (DST_bias)
        If bUseDST Then
            ' This mirrors ConvertDateTo with the roles swapped. oTimeZoneFrom's bias goes to UTC
            ' and this zone's bias comes back from it.
            If oTimeZoneFrom.DateInDaylightRange(dDate) Then
                dDst = dDate.AddMinutes(oTimeZoneFrom.Bias + oTimeZoneFrom.DaylightBias)
            Else
                dDst = dDate.AddMinutes(oTimeZoneFrom.Bias)
            End If
        Else
            dDst = dDate.AddMinutes(oTimeZoneFrom.Bias)
        End If

        'calculate local time for Destination time zone
        'Curr = Oth + (current_bias) + (DST_bias)
        'Curr = UTC + (othr_bias) + (DST_bias)
        If bUseDST Then
            ' This zone's daylight test also uses the original dDate.
            If DateInDaylightRange(dDate) Then
                dDst = dDst.AddMinutes(-(Bias + DaylightBias))
            Else
                dDst = dDst.AddMinutes(-Bias)
            End If
        Else
            dDst = dDst.AddMinutes(-Bias)
        End If

        ConvertDateFrom = FixDate(dDst)

    End Function

    'ConvertDateToUTC() -- convert to UTC
    Public Function ConvertDateToUTC( _
        ByVal dDate As Date, _
        ByVal bUseDST As Boolean) As Date

        Dim dDst As Date

        'Curr = UTC + (current_bias) + (DST_bias)
        'UTC = Curr - (current_bias) - (DST_bias)
        'UTC = Curr + (-current_bias)
        If bUseDST Then
            ' With Bias -60 and DaylightBias -60, 12:00 in daylight gives 10:00 UTC.
            If DateInDaylightRange(dDate) Then
                dDst = dDate.AddMinutes(Bias + DaylightBias)
            Else
                dDst = dDate.AddMinutes(Bias)
            End If
        Else
            dDst = dDate.AddMinutes(Bias)
        End If

        ConvertDateToUTC = FixDate(dDst)

    End Function

    'ConvertDateFromUTC() -- convert from UTC
    Public Function ConvertDateFromUTC(ByVal dDate As Date, _
                                       ByVal bUseDST As Boolean) As Date
        Dim dDst As Date

        'Curr = UTC + (current_bias) + (DST_bias)
        'UTC = Curr - (current_bias) - (DST_bias)
        'UTC = Curr + (-current_bias)
        'Curr = UTC + (current_bias)
        'Curr = UTC + (-(-current_bias))
        If bUseDST Then
            ' Daylight is tested on the UTC input itself.
            If DateInDaylightRange(dDate) Then
                dDst = dDate.AddMinutes(-(Bias + DaylightBias))
            Else
                dDst = dDate.AddMinutes(-Bias)
            End If
        Else
            dDst = dDate.AddMinutes(-Bias)
        End If

        ConvertDateFromUTC = FixDate(dDst)

    End Function

    'LoadFromRegistry()
    Public Function LoadFromRegistry( _
        ByVal nId As CallaRo.enuNSTimeZone, _
        ByVal sTZKey As String) As Boolean


        ' The method returns True once the offsets are loaded, even if names are missing. It
        ' returns False, with meId already set, when the key or its TZI value is absent, so the
        ' caller can fall back to the database. The local zone ignores sTZKey.
        Dim nResult As Integer
        Dim tTZInf As TIME_ZONE_INFORMATION
        Dim tTZReg As TIME_ZONE_INFORMATION_REG
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim abInf() As Byte
        Dim oReader As System.IO.BinaryReader

        meId = nId

        If nId = CallaRo.enuNSTimeZone.nsName_Local Then
            'Local time: get the information with the API
            tTZInf.Initialize()
            ' A failed call raises instead of returning False, so the caller's Try ends the whole
            ' load.
            nResult = GetTimeZoneInformation(tTZInf)
            If nResult = TIME_ZONE_ID_INVALID Then
                Err.Raise(-2147220500, "CTimeZone.Initialize", "GetTimeZoneInformation() API failed.")
            End If

            'assign variables
            mdBias = tTZInf.Bias
            mdStandardBias = tTZInf.StandardBias
            mdDaylightBias = tTZInf.DaylightBias
            mtStandardDate = tTZInf.StandardDate
            mtDaylightDate = tTZInf.DaylightDate
            ' The API gives no display name, so lists show this fixed text for the local entry.
            msDisplayName = "(System)"
            ' The API names are fixed buffers of 32 wide characters.
            msStandardName = StringFromWChar(tTZInf.StandardName, 32)
            msDaylightName = StringFromWChar(tTZInf.DaylightName, 32)

        Else
            'other time zones: get the information from registry
            oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sTZKey)
            If oKey Is Nothing Then
                CallaRo.modOTError.Log("CTimeZone.Initialize: " & _
                    "Key not found in registry. " & _
                    "Time zone id=" & nId & ", " & _
                    "Registry key=" & sTZKey)
                Exit Function
            End If

            'get the name of the time zone
            msDisplayName = DirectCast(oKey.GetValue("Display", ""), String)
            msStandardName = DirectCast(oKey.GetValue("Std", ""), String)
            msDaylightName = DirectCast(oKey.GetValue("Dlt", ""), String)

            'get the TZI "binary" data
            abInf = oKey.GetValue("TZI")
            oKey.Close()
            ' A value too short for the whole structure is rejected before parsing, so the reader
            ' never runs past the end.
            If abInf Is Nothing OrElse abInf.Length < TIME_ZONE_INFORMATION_REG.Size Then
                CallaRo.modOTError.Log("CTimeZone.Initialize: " & _
                    "Time Zone information (binary data) not found in registry. " & _
                    "Time zone id=" & nId & ", " & _
                    "Registry key=" & sTZKey)
                Exit Function
            End If

            'parse the array to get the TZI info
            oReader = New System.IO.BinaryReader(New System.IO.MemoryStream(abInf))
            tTZReg.FromBinary(oReader)
            oReader.Close()

            'assign variables
            mdBias = tTZReg.Bias
            mdStandardBias = tTZReg.StandardBias
            mdDaylightBias = tTZReg.DaylightBias
            mtStandardDate = tTZReg.StandardDate
            mtDaylightDate = tTZReg.DaylightDate

        End If

        'check for errors
        If msDisplayName = "" Or msStandardName = "" Or msDaylightName = "" Then
            'something important is probably missing: log
            CallaRo.modOTError.Log("CTimeZone.LoadFromRegistry: One or more information not found in registry. " & _
                    "Time zone id=" & nId & ", " & _
                    "Registry key=" & sTZKey & ", " & _
                    "DisplayName=" & msDisplayName & ", " & _
                    "StandardName=" & msStandardName & ", " & _
                    "DaylightName=" & msDaylightName)
            'we'll continue the loading even if the key attributes are not set
            'in the registry
        End If

        'if no standard date is set then by definition the
        'hemisphere doesn't observe daylight times
        mbSupportDaylight = mtStandardDate.wMonth <> 0

        LoadFromRegistry = True

    End Function

    'LoadFromRecordset()
    Public Function LoadFromRecordset( _
        ByVal oTZRecord As System.Data.OleDb.OleDbDataReader) As Boolean

        ' Columns are read by name, so a missing column or a null value throws. meId is
        ' overwritten from the row. Standard and daylight names are not read here. They keep what
        ' LoadFromRegistry stored, which is empty when the registry key was missing.
        meId = oTZRecord.GetInt32(oTZRecord.GetOrdinal("TimeZoneId"))
        msDisplayName = oTZRecord.GetString(oTZRecord.GetOrdinal("DisplayName"))
        mdBias = oTZRecord.GetDouble(oTZRecord.GetOrdinal("Bias"))
        mbSupportDaylight = oTZRecord.GetBoolean(oTZRecord.GetOrdinal("SupportDaylight"))

        ' The rule columns are read only for daylight zones, so they may be null in other rows.
        If mbSupportDaylight Then
            mdStandardBias = oTZRecord.GetDouble(oTZRecord.GetOrdinal("StandardBias"))
            mdDaylightBias = oTZRecord.GetDouble(oTZRecord.GetOrdinal("DaylightBias"))
            mtDaylightDate = SystemTimeFromDateTZ(oTZRecord.GetDateTime(oTZRecord.GetOrdinal("DaylightDate")))
            mtStandardDate = SystemTimeFromDateTZ(oTZRecord.GetDateTime(oTZRecord.GetOrdinal("StandardDate")))
        Else
            'daylight not supported
            mdStandardBias = 0
            mdDaylightBias = 0
            ' An all-zero SYSTEMTIME marks "no rule", and DateFromSystemTime turns it into the
            ' zero date.
            Dim tDate As SYSTEMTIME
            mtDaylightDate = tDate
            mtStandardDate = tDate
        End If

        LoadFromRecordset = True

    End Function

    'DateFromSystemTime() -- convert the SYSTEMTIME date format
    '                       to a VB date -- nRefYear is used to
    '                       calculate a year non date; esentially,
    '                       if the SYSTEMTIME structure has no
    '                       year value [like the standard and
    '                       daylight date] -- this parameter is
    '                       used to determine what year is this
    '                       date for
    Private Function DateFromSystemTime( _
        ByRef tTime As SYSTEMTIME, _
        ByVal nRefYear As Integer) As Date

        If tTime.wDay = 0 And _
           tTime.wDayOfWeek = 0 And _
           tTime.wHour = 0 And _
           tTime.wMilliseconds = 0 And _
           tTime.wMinute = 0 And _
           tTime.wMonth = 0 And _
           tTime.wSecond = 0 And _
           tTime.wYear = 0 Then
            'no value is set: return minvalue.
            DateFromSystemTime = #12:00:00 AM#
        ElseIf tTime.wYear = 0 Then
            'no year is set: assume that this is a "weekday occurence"
            'type of date
            If nRefYear = 0 Then nRefYear = Year(Today)
            ' For a relative rule, wDay is the occurrence 1..5, with 5 meaning the last one.
            ' wDayOfWeek counts 0..6 from Sunday, hence the +1 for VB weekdays, and milliseconds
            ' are dropped. Example: wMonth 3, wDayOfWeek 0, wDay 2 and wHour 2, in a year whose
            ' March 1 is a Wednesday, give March 12 at 02:00.
            DateFromSystemTime = WeekdayOccurenceDate( _
                nRefYear, _
                tTime.wMonth, _
                tTime.wDayOfWeek + 1, _
                tTime.wDay).Add(New TimeSpan( _
                    tTime.wHour, _
                    tTime.wMinute, _
                    tTime.wSecond))
        Else
            'regular SYSTEMTIME conversion to Date
            DateFromSystemTime = New Date( _
                tTime.wYear, _
                tTime.wMonth, _
                tTime.wDay, _
                tTime.wHour, _
                tTime.wMinute, _
                tTime.wSecond)
        End If
    End Function

    'SystemTimeFromDate() -- convert a date to SYSTEMTIME structure
    '                        the known standard and daylight dates
    '                        have no year: this fucntion removes
    '                        the year portion of the date to make
    '                        this kind of date
    Private Function SystemTimeFromDateTZ(ByVal dDate As Date) As SYSTEMTIME

        ' This builds the year-less form DateFromSystemTime expects. wYear is 0 and wDay holds the
        ' weekday occurrence, so the rule recurs in later years. wMilliseconds stays 0.
        With SystemTimeFromDateTZ
            .wMonth = Month(dDate)
            .wYear = 0
            .wHour = Hour(dDate)
            .wMinute = Minute(dDate)
            .wSecond = Second(dDate)

            ' Weekday with vbSunday returns 1..7, while SYSTEMTIME counts 0..6 from Sunday.
            .wDayOfWeek = Weekday(dDate, vbSunday) - 1
            .wDay = WeekdayOccurenceDay(dDate)

        End With

    End Function

    ''' <summary>
    ''' Returns the nOccurence-th nDayOfWeek (1 = Sunday) of the month, with occurrences clamped to
    ''' 1..5. A 5th occurrence that falls in the next month moves back one week. One step is enough
    ''' because the 4th always falls by day 28.
    ''' </summary>
    Private Function WeekdayOccurenceDate(ByVal nYear As Integer, _
                                          ByVal nMonth As Integer, _
                                          ByVal nDayOfWeek As Integer, _
                                          ByVal nOccurence As Integer) As Date

        Dim dAux As Date
        Dim nAdd As Integer

        'limit the occurence between 1 and 5
        If nOccurence < 1 Then nOccurence = 1
        If nOccurence > 5 Then nOccurence = 5

        'initializations
        dAux = DateSerial(nYear, nMonth, 1)

        'get the number of days
        nAdd = nDayOfWeek - Weekday(dAux, vbSunday)
        ' This gives the days from the 1st to the first wanted weekday, 0..6. If the 1st is a
        ' Wednesday (4) and Sunday (1) is wanted, -3 wraps to 4, giving day 5.
        If nAdd < 0 Then nAdd = 7 + nAdd

        'add the necessary count for the occurence
        nAdd = nAdd + ((nOccurence - 1) * 7)

        'increase the day count in the date
        dAux = DateAdd(DateInterval.Day, nAdd, dAux)

        'verify that the date is valid
        If nMonth <> Month(dAux) Then
            'invalid date: the specified month doesn't
            'have 5 occurances of the specified day:
            'substract one week
            dAux = DateAdd(DateInterval.WeekOfYear, -1, dAux)
        End If

        'set the function value
        WeekdayOccurenceDate = dAux

    End Function

    ''' <summary>
    ''' Returns which occurrence of its weekday dDate is within its month: day d gives (d - 1) \ 7 +
    ''' 1. A 4th occurrence that is also the month's last becomes 5.
    ''' </summary>
    Private Function WeekdayOccurenceDay(ByVal dDate As Date) As Integer

        Dim nResult As Integer
        Dim dAux As Date

        'init
        dAux = DateSerial(Year(dDate), Month(dDate), 1)
        ' Only the date part is compared with the midnight steps below.
        dDate = DateValue(dDate)

        'count the number of weeks beetween the first date in
        'the month and the specified date
        Do While dAux <= dDate
            ' This counts the 1st, 8th, 15th and so on, up to dDate.
            nResult = nResult + 1
            dAux = DateAdd(DateInterval.WeekOfYear, 1, dAux)
        Loop

        'verify if the resulting week is not the first of the
        'month - in some cases even first occurences of the weekday
        'will return the 5th occurence -- if this is the case
        'adjust the value
        If nResult = 4 And Month(DateAdd(DateInterval.WeekOfYear, 1, dDate)) <> Month(dDate) Then
            ' Storing 5 makes the rule mean "last", so it still lands on the last weekday in years
            ' where that month has five of them. Example: day 25 of a 31-day month counts 4, and a
            ' week later is in the next month, so it becomes 5.
            nResult = nResult + 1
        End If

        WeekdayOccurenceDay = nResult

    End Function

    '-----------------------------------
    '--- structures

    Private Structure TIME_ZONE_INFORMATION_REG
        ''' <summary>
        ''' These fields follow the byte layout of the registry TZI value: three 32-bit biases, then
        ''' two SYSTEMTIMEs. FromBinary reads them in this order, so do not reorder them.
        ''' </summary>
        Dim Bias As Integer
        Dim StandardBias As Integer
        Dim DaylightBias As Integer
        Dim StandardDate As SYSTEMTIME
        Dim DaylightDate As SYSTEMTIME

        'Size() -- estimate the "binary" size of the structure
        Public Shared ReadOnly Property Size() As Integer
            Get
                Dim lBase As Integer
                Dim lIntLen As Integer

                ' Len of an Integer is 4, so the size is 12 bytes plus two SYSTEMTIME sizes.
                lIntLen = Len(lBase)
                lBase = 3 * lIntLen
                Return lBase + (2 * SYSTEMTIME.Size)
            End Get
        End Property

        'FromBinary() -- retrieve the info from binary array
        Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

            ' StandardDate precedes DaylightDate in the stored bytes.
            Bias = oReader.ReadInt32()
            StandardBias = oReader.ReadInt32()
            DaylightBias = oReader.ReadInt32()
            StandardDate.FromBinary(oReader)
            DaylightDate.FromBinary(oReader)

        End Sub
    End Structure

End Class
