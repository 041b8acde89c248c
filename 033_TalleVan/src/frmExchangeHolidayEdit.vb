' Lets the user pick a country and then an exchange, or the "(All Exchanges)" entry, and view, add
' or remove rows in the Holidays table for that choice. Holiday times are stored in UTC and
' converted to and from the exchange's time zone, which GetExchangeTimeZone looks up. The list
' selection handlers set msCountry and msExchange, and the display, save and remove routines read
' those fields. The all-exchanges entry is written to the Exchange column as "*". Any successful
' insert or delete sets mbChanges, which triggers a restart notice when the form closes.
Option Strict Off
Option Explicit On
Imports CallaRo.clsTimeZoneManager
Imports CallaRo.clsTradePeriodAlert
Friend Class frmExchangeHolidayEdit
    ''' <summary>
    ''' This entry always sits at the top of the exchanges list. Every query maps it to "*" in the
    ''' Exchange column, or, for session times, to the default exchange.
    ''' </summary>
    Private Const ALL_EXCHANGES As String = "(All Exchanges)"
    ''' <summary>
    ''' A whole-day holiday runs from 00:00 to 23:59, which is 1439 minutes. A row spanning exactly
    ''' this many minutes is displayed as a date only.
    ''' </summary>
    Private Const TRADE_DAY_MINUTES As Short = 1439

    ''' <summary>
    ''' Set by Initialize and read for the default country and exchange, so Initialize must be
    ''' called before the form loads.
    ''' </summary>
    Private moTPMgr As CTradePeriodMgr
    ''' <summary>
    ''' Current selections, written by the list handlers and read by the display, save and remove
    ''' routines.
    ''' </summary>
    Private msCountry As String
    Private msExchange As String
	''' <summary>
	''' Set after a successful insert or delete and checked only when the form closes.
	''' </summary>
	Private mbChanges As Boolean
	
	Public Sub Initialize(ByVal oTPMgr As CTradePeriodMgr)
		moTPMgr = oTPMgr
	End Sub
	
	Public Sub frmExchangeHolidayEdit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Dim i As Integer
        Dim sQuery As String

		' Add becomes enabled once an exchange is selected, and Remove once a holiday is listed or
		' selected.
		cmdRemove.Enabled = False
		cmdAdd.Enabled = False
		
		'--- Load Countries and exchanges
		
		sQuery = "Select Distinct Country From ExchangeInfo"
        LoadList(lstCountries, sQuery, "Country")
		
		' Matches the default country case-insensitively. Setting SelectedIndex raises
		' lstCountries_SelectedIndexChanged, which loads the exchanges, selects the first one and
		' so loads its holidays.
		If (lstCountries.Items.Count > 0) Then
            For i = 0 To lstCountries.Items.Count - 1
                If (StrComp(CStr(lstCountries.Items.Item(i)), moTPMgr.DefaultCountry, CompareMethod.Text) = 0) Then
                    lstCountries.SelectedIndex = i
                    Exit For
                End If
            Next i
        End If

		If lstCountries.SelectedIndex < 0 Then
			lstCountries.SelectedIndex = 0
		End If
	End Sub
	
	Private Sub frmExchangeHolidayEdit_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
		If (mbChanges) Then
			MsgBox("Changes in the holidays will become effective after restarting!",  MsgBoxStyle.Information  +  MsgBoxStyle.OKOnly, "Exchange Manager")
		End If
	End Sub
	
	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        ' Opens dialog for adding new holidays
        Dim dStartTime As Date
        Dim dEndTime As Date

        ' Session times converted to the exchange time zone are passed to the add dialog along
        ' with this form, and the dialog is disposed once its modal display ends.
        Dim fAddHoliday As New frmAddHoliday
        GetExchangeSessionTimeInfo(msCountry, msExchange, dStartTime, dEndTime)
        fAddHoliday.Initialize(Me, msCountry, msExchange, dStartTime, dEndTime)
        fAddHoliday.ShowDialog(Me)
        fAddHoliday.Dispose()
	End Sub
	
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub
	
	Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        ' Remove selected holiday
		If RemoveHoliday() Then
			DisplayHolidays(msCountry, msExchange)
            mbChanges = True
        End If
	End Sub
	
	Private Sub lstCountries_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstCountries.SelectedIndexChanged
        Dim i As Integer
		
		' The loop only tests whether any item is selected and then reads the value through
		' SelectedIndex. When nothing is selected, msCountry keeps its previous value.
		For i = 0 To lstCountries.Items.Count - 1
			If lstCountries.GetSelected(i) Then
				msCountry = DirectCast(lstCountries.Items.Item(lstCountries.SelectedIndex), String)
				DisplayExchanges(msCountry)
				Exit For
			End If
		Next i
	End Sub

    Private Sub lstExchanges_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstExchanges.SelectedIndexChanged
        Dim i As Integer

        For i = 0 To lstExchanges.Items.Count - 1
            If lstExchanges.GetSelected(i) Then
                msExchange = DirectCast(lstExchanges.Items.Item(lstExchanges.SelectedIndex), String)
                DisplayHolidays(msCountry, msExchange)
                ' Add is enabled only after an exchange has been chosen, so msExchange is set
                ' before any save.
                cmdAdd.Enabled = True
                Exit For
            End If
        Next i
    End Sub

    Private Sub lstHolidays_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstHolidays.SelectedIndexChanged
        cmdRemove.Enabled = True
    End Sub

    ''' <summary>
    ''' LoadList appends to the list without clearing it first, and a null field value is added as
    ''' an empty string.
    ''' </summary>
    Private Sub LoadList(ByVal oList As System.Windows.Forms.ListBox, ByVal sQuery As String, ByVal sField As String)
        ' Load listbox using sField from database sQuery

        Dim iField As Integer
        Dim oRS As OleDb.OleDbDataReader

        oRS = gdbExchanges.GetDataReaderEx(sQuery)
        iField = oRS.GetOrdinal(sField)

        Do While oRS.Read()
            oList.Items.Add(PelviLix.modDBUtils.StringScreenForNull(oRS, iField, ""))
        Loop
        oRS.Close()
    End Sub

    Private Sub DisplayExchanges(ByVal sCountry As String)
        ' Displays exchanges based on country
        Dim sQuery As String

        ' Clearing and then adding the all-exchanges entry guarantees the count check below is
        ' true, so index 0, the all-exchanges entry, is selected by default.
        lstExchanges.Items.Clear()
        lstExchanges.Items.Add(ALL_EXCHANGES)
        sQuery = "Select Distinct [Name] From Exchanges Where [Country] = '" & SQLFixup(sCountry) & "' Order By [Name] Asc"
        LoadList(lstExchanges, sQuery, "Name")
        If (lstExchanges.Items.Count > 0) Then
            lstExchanges.SelectedIndex = 0
        End If
    End Sub

    Private Sub DisplayHolidays(ByVal sCountry As String, ByVal sExchange As String)
        ' Displays holidays based on country and exchangeName

        Dim sQuery As String
        Dim sHoliday As String
        Dim dStartTime As Date
        Dim dEndTime As Date
        Dim oRS As OleDb.OleDbDataReader
        Dim eTZ As CallaRo.enuNSTimeZone

        lstHolidays.Items.Clear()

        ' Only the local copy is changed. The time zone lookup below uses the member fields, and
        ' GetExchangeTimeZone does its own mapping.
        If sExchange = ALL_EXCHANGES Then
            sExchange = "*"
        End If

        eTZ = GetExchangeTimeZone(msCountry, msExchange) ' TimeZone used by exchange
        sQuery = "SELECT [Start Time], [End Time] FROM Holidays WHERE [Country] = '" & SQLFixup(sCountry) & "' AND [Exchange] = '" & SQLFixup(sExchange) & "' ORDER BY [Start Time] ASC"

        oRS = gdbExchanges.GetDataReaderEx(sQuery)

        Do While oRS.Read()
            dStartTime = PelviLix.modDBUtils.DateScreenForNull(oRS, "Start Time", #1/1/2970#)
            ' Converts the stored UTC value to the exchange's time zone for display.
            dStartTime = goTZManager.ConvertDate(dStartTime, CallaRo.enuNSTimeZone.NSTimeZone_UTC, eTZ, False)

            dEndTime = PelviLix.modDBUtils.DateScreenForNull(oRS, "End Time", #1/1/2970#)
            dEndTime = goTZManager.ConvertDate(dEndTime, CallaRo.enuNSTimeZone.NSTimeZone_UTC, eTZ, False)

            ' For example, a row from 00:00 to 23:59 in exchange time gives 1439 minutes and is
            ' shown as a short date. Any other span is shown as start and end.
            If DateDiff(DateInterval.Minute, dStartTime, dEndTime) = TRADE_DAY_MINUTES Then
                sHoliday = FormatDateTime(dStartTime, DateFormat.ShortDate)
            Else
                ' The implicit Date-to-string conversion omits the time when it is midnight, so
                ' neither AM nor PM appears and " 12:00 AM" is added. RemoveHoliday rebuilds this
                ' exact text to find the row to delete.
                If InStr(1, dStartTime, "AM", CompareMethod.Text) = 0 And InStr(1, dStartTime, "PM", CompareMethod.Text) = 0 Then
                    sHoliday = dStartTime & " 12:00 AM" & " - " & dEndTime
                Else
                    sHoliday = dStartTime & " - " & dEndTime
                End If
            End If

            lstHolidays.Items.Add(sHoliday)
        Loop

        oRS.Close()

        ' Selecting the first row keeps Remove enabled only while there is something to remove.
        If lstHolidays.Items.Count > 0 Then
            lstHolidays.SelectedIndex = 0
            cmdRemove.Enabled = True
        Else
            cmdRemove.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Times arrive in the exchange's time zone and are converted to UTC before each duplicate
    ''' check and insert. For a partial day, the arguments mark the span kept open, and the day
    ''' outside it is stored as up to two rows: for instance, 09:30 to 16:00 gives 00:00–09:29 and
    ''' 16:00–23:59.
    ''' </summary>
    Public Sub SaveHoliday(ByVal sCountry As String, ByVal sExchange As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bPartial As Boolean)
        ' Saves a holiday and refresh screen
        Dim bSavedHoliday As Boolean
        Dim bExists As Boolean
        Dim dStart As Date  'holds the start of partial holiday
        Dim dEnd As Date    'holds the end of a partial holiday
        Dim eTZ As CallaRo.enuNSTimeZone

        ' This tests the msExchange field, not the sExchange argument.
        If msExchange = ALL_EXCHANGES Then
            sExchange = "*"
        End If

        eTZ = GetExchangeTimeZone(msCountry, msExchange) ' TimeZone used by exchange

        If bPartial Then    'Partial day closure

            'Set dStart to beginning of day
            dStart = CDate(FormatDateTime(dStartDate, DateFormat.ShortDate))

            'Set dEnd to one minute before midnight
            dEnd = Date.FromOADate(dStart.ToOADate + 0.9993055555555556)

            'Set dStartDate to start of the partial closure
            dStartDate = Date.FromOADate(dStartDate.ToOADate - 1 / 1440)

            'Need to convert what the user thinks to UTC
            dStart = goTZManager.ConvertDate(dStart, eTZ, CallaRo.enuNSTimeZone.NSTimeZone_UTC, False)
            dStartDate = goTZManager.ConvertDate(dStartDate, eTZ, CallaRo.enuNSTimeZone.NSTimeZone_UTC, False)

            'Save the Morning part of the partial closure
            If dStartDate > dStart Then
                If NewHoliday(sCountry, sExchange, dStart, dStartDate) Then
                    SaveHolidayToDB(sCountry, sExchange, dStart, dStartDate)
                    ' bExists records that a row was inserted, and bSavedHoliday records that a
                    ' duplicate was found.
                    bExists = True
                Else
                    bSavedHoliday = True
                End If
            End If

            dEnd = goTZManager.ConvertDate(dEnd, eTZ, CallaRo.enuNSTimeZone.NSTimeZone_UTC, False)
            dEndDate = goTZManager.ConvertDate(dEndDate, eTZ, CallaRo.enuNSTimeZone.NSTimeZone_UTC, False)

            ' When the open span ends at 23:59 or later, no evening row is written.
            If dEnd > dEndDate Then
                If NewHoliday(sCountry, sExchange, dEndDate, dEnd) Then
                    SaveHolidayToDB(sCountry, sExchange, dEndDate, dEnd)
                    bExists = True
                Else
                    bSavedHoliday = True
                End If
            End If

            ' The OR keeps an earlier true value from being cleared by a partial save that inserts
            ' nothing.
            mbChanges = mbChanges Or bExists

            ' A duplicate in either half shows this message, even if the other half was inserted.
            If bSavedHoliday Then _
                MsgBox("Could not save partial Holiday because it already exists.", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Existing Holiday")

            If bExists Then _
                DisplayHolidays(sCountry, sExchange)

        Else 'Full day closure

            dStartDate = goTZManager.ConvertDate(dStartDate, eTZ, CallaRo.enuNSTimeZone.NSTimeZone_UTC, False)
            dEndDate = goTZManager.ConvertDate(dEndDate, eTZ, CallaRo.enuNSTimeZone.NSTimeZone_UTC, False)

            ' A duplicate is an existing row with the same country, exchange, start and end.
            If NewHoliday(sCountry, sExchange, dStartDate, dEndDate) Then
                SaveHolidayToDB(sCountry, sExchange, dStartDate, dEndDate)
                DisplayHolidays(sCountry, sExchange)
                mbChanges = True
            Else
                MsgBox("Could not save Holiday because it already exists.", MsgBoxStyle.Information + MsgBoxStyle.OKOnly, "Existing Holiday")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the selected holiday by rebuilding each row's display text exactly as DisplayHolidays
    ''' does and comparing it with the selected item. Only the first match is deleted, and it
    ''' returns True. If no row matches, it returns the default False.
    ''' </summary>
    Public Function RemoveHoliday() As Boolean
        Dim sQuery As String
        Dim sHoliday As String
        Dim sExchaneForDB As String
        Dim oRS As OleDb.OleDbDataReader
        Dim dStartTime As Date
        Dim dEndTime As Date
        Dim dStartTimeUTC As Date
        Dim dEndTimeUTC As Date
        Dim eTZ As CallaRo.enuNSTimeZone

        If (msExchange = ALL_EXCHANGES) Then
            sExchaneForDB = "*"
        Else
            sExchaneForDB = msExchange
        End If

        'Get TimeZone
        eTZ = GetExchangeTimeZone(msCountry, msExchange)
        sQuery = "Select * From Holidays Where [Country] = '" & SQLFixup(msCountry) & "' And [Exchange] = '" & SQLFixup(sExchaneForDB) & "' Order By [Start Time] ASC"
        oRS = gdbExchanges.GetDataReader(sQuery)
        Try
            Do While oRS.Read()
                ' Retrieves dates from database and converts them to exchange timezone
                dStartTimeUTC = PelviLix.modDBUtils.DateScreenForNull(oRS, "Start Time", #1/1/2970#)
                dStartTime = goTZManager.ConvertDate(dStartTimeUTC, CallaRo.enuNSTimeZone.NSTimeZone_UTC, eTZ, False)
                dEndTimeUTC = PelviLix.modDBUtils.DateScreenForNull(oRS, "End Time", #1/1/2970#)
                dEndTime = goTZManager.ConvertDate(dEndTimeUTC, CallaRo.enuNSTimeZone.NSTimeZone_UTC, eTZ, False)

                ' Formats date to be displayed on screen
                If DateDiff(DateInterval.Minute, dStartTime, dEndTime) = TRADE_DAY_MINUTES Then
                    sHoliday = FormatDateTime(dStartTime, DateFormat.ShortDate)
                Else
                    If InStr(1, dStartTime, "AM", CompareMethod.Text) = 0 And InStr(1, dStartTime, "PM", CompareMethod.Text) = 0 Then
                        sHoliday = dStartTime & " 12:00 AM" & " - " & dEndTime
                    Else
                        sHoliday = dStartTime & " - " & dEndTime
                    End If
                End If

                ' Removes selected holiday from database
                If sHoliday = DirectCast(lstHolidays.Items.Item(lstHolidays.SelectedIndex), String) And lstHolidays.GetSelected(lstHolidays.SelectedIndex) Then
                    ' Deletes by the UTC values read from the row itself rather than reconverting
                    ' the displayed times, so the key matches the stored values.
                    sQuery = String.Format("DELETE FROM [Holidays] WHERE [Country]='{0}' AND [Exchange]='{1}' AND [Start Time]=#{2}# AND [End Time]=#{3}#", SQLFixup(msCountry), SQLFixup(sExchaneForDB), DateFormatToUS(dStartTimeUTC), DateFormatToUS(dEndTimeUTC))
                    gdbExchanges.ExecuteNonQuery(sQuery)
                    RemoveHoliday = True
                    Exit Function
                End If
            Loop
        Finally
            ' Finally closes the reader on the early Exit Function as well.
            oRS.Close()
        End Try
    End Function

    Private Function NewHoliday(ByVal sCountry As String, ByVal sExchange As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        ' Returns true if the holiday is not already in table
        Dim oScalar As Object
        Dim sQuery As String

        sQuery = "SELECT [Country] FROM [Holidays] WHERE [Country] = '" & SQLFixup(sCountry) & "' AND [Exchange] = '" & SQLFixup(sExchange) & _
                 "' AND [Start Time] = #" & DateFormatToUS(dStartDate) & "# AND [End Time] = #" & DateFormatToUS(dEndDate) & "#"
        oScalar = gdbExchanges.ExecuteScalar(sQuery)
        ' ExecuteScalar returns Nothing when no row matches, so that result, or a null first
        ' column, means the holiday is new.
        NewHoliday = (oScalar Is Nothing) OrElse IsDBNull(oScalar)
    End Function

    Private Function GetExchangeTimeZone(ByVal sCountry As String, ByVal sExchange As String) As CallaRo.enuNSTimeZone
        ' Reads time zone id from exchangeInfo based on the exchange time zone id
        Dim oRS As OleDb.OleDbDataReader
        Dim sQuery As String

        ' Rows are ordered by [Time Zone] descending and only the first is used. With no row or a
        ' null TimeZoneID, the result is the Eastern zone.
        If (sExchange = ALL_EXCHANGES) Then
            sExchange = "*"
        End If
        sQuery = "SELECT [TimeZoneID] FROM [ExchangeInfo] WHERE [Country] = '" & SQLFixup(sCountry) & _
            "' AND [Name]='" & SQLFixup(sExchange) & "' ORDER BY [Time Zone] DESC"
        oRS = gdbExchanges.GetDataReader(sQuery)
        Try
            If (oRS.Read()) Then
                Return CShort(PelviLix.modDBUtils.Int16ScreenForNull(oRS, "TimeZoneID", CShort(CallaRo.enuNSTimeZone.NSTimeZone_Eastern)))
            End If
            Return CallaRo.enuNSTimeZone.NSTimeZone_Eastern
        Finally
            oRS.Close()
        End Try
    End Function

    Private Sub GetExchangeSessionTimeInfo(ByVal sCountry As String, ByVal sExchange As String, ByRef dStartTime As Date, ByRef dEndTime As Date)
        ' Read session time from Exchanges
        Dim sQuery As String
        Dim oRS As OleDb.OleDbDataReader
        Dim eTZ As CallaRo.enuNSTimeZone

        ' Session times for the all-exchanges entry come from the manager's default country and
        ' exchange.
        If sExchange = ALL_EXCHANGES Then
            sCountry = moTPMgr.DefaultCountry
            sExchange = moTPMgr.DefaultExchange
        End If

        sQuery = "Select [Start Time], [End Time] From Exchanges Where [Country] = '" & SQLFixup(sCountry) & _
            "' AND [Name] = '" & SQLFixup(sExchange) & "'"

        'Retreive time from database as UTC.  This will convert the time which may have localized into UTC
        oRS = gdbExchanges.GetDataReaderEx(sQuery)
        ' With no matching row, the ByRef outputs are left as the caller passed them.
        If oRS.Read() Then
            dStartTime = PelviLix.modDBUtils.DateScreenForNull(oRS, "Start Time", #1/1/1970#)
            dEndTime = PelviLix.modDBUtils.DateScreenForNull(oRS, "End Time", #1/1/1970#)

            ' The zone is looked up with the possibly substituted country and exchange, so it
            ' matches the row that was read.
            eTZ = GetExchangeTimeZone(sCountry, sExchange)

            ' Convert to exchange timezone
            dStartTime = goTZManager.ConvertDate(dStartTime, CallaRo.enuNSTimeZone.NSTimeZone_UTC, eTZ, False)
            dEndTime = goTZManager.ConvertDate(dEndTime, CallaRo.enuNSTimeZone.NSTimeZone_UTC, eTZ, False)
            ' FormatDateTime returns a time-only string, and assigning it back to a Date leaves
            ' only the time of day meaningful for the caller.
            dStartTime = FormatDateTime(dStartTime, DateFormat.ShortTime)
            dEndTime = FormatDateTime(dEndTime, DateFormat.ShortTime)
        End If
        oRS.Close()
    End Sub

    Private Function SaveHolidayToDB(ByVal sCountry As String, ByVal sExchange As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        ' Insert a holiday into database
        Dim sQuery As String

        ' Fenvelio is always written as 0. The function returns True only once ExecuteNonQuery has
        ' returned, so a failing insert throws rather than returning False.
        sQuery = "Insert Into Holidays ([Country], [Exchange], [Start Time], [End Time], [Fenvelio]) " & _
            "Values('" & SQLFixup(sCountry) & "','" & SQLFixup(sExchange) & "',#" & DateFormatToUS(dStartDate) & "#,#" & _
             DateFormatToUS(dEndDate) & "#, 0)"
            gdbExchanges.ExecuteNonQuery(sQuery)
            SaveHolidayToDB = True
    End Function 'SaveHolidayToDB

End Class
