''' <summary>
''' Collects a holiday date for a country and exchange, optionally limited to a time range, and
''' hands it to the parent form's SaveHoliday. Initialize must run before the form is used, since it
''' stores the parent, country and exchange that the add button later passes on. A whole-day holiday
''' runs from midnight to 23:59 of the entered date. The partial checkbox unlocks the time boxes,
''' and both times must then be valid dates or nothing is saved.
''' </summary>
Friend Class frmAddHoliday
	Inherits System.Windows.Forms.Form
	
	Private msCountry As String
	Private msExchange As String

    Private moParent As frmExchangeHolidayEdit

	Public Sub Initialize(ByVal oParent As frmExchangeHolidayEdit, ByVal sCountry As String, ByVal sExchange As String, ByVal dStartTime As Date, ByVal dEndTime As Date)
		moParent = oParent
		
		msCountry = sCountry
		msExchange = sExchange
		
		txtStartTime.Enabled = False
		txtEndTime.Enabled = False
		
		' The date box defaults to today, while the time boxes take the caller's start and end
		' values.
		txtStartDate.Text = FormatDateTime(Now, DateFormat.ShortDate)
		
		txtStartTime.Text = CStr(dStartTime)
		txtEndTime.Text = CStr(dEndTime)
	End Sub
	
    Private Sub chkPartial_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPartial.CheckStateChanged
        If chkPartial.CheckState = CheckState.Checked Then
            txtStartTime.Enabled = True
            txtEndTime.Enabled = True
        Else
            txtStartTime.Enabled = False
            txtEndTime.Enabled = False
        End If
    End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Close()
	End Sub
	
	Private Sub cmdAddHoliday_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddHoliday.Click
		Dim dHolidayStart As Date
		Dim dHolidayEnd As Date
		Dim bPartial As Boolean
		
		If IsDate(txtStartDate.Text) = True Then
			
			' Formatting to a short date and parsing it back drops any time part, leaving midnight
			' of the entered day.
			dHolidayStart = CDate(FormatDateTime(CDate(txtStartDate.Text), DateFormat.ShortDate))
			' 0.9993055555555556 of a day is 1439 of 1440 minutes.
			dHolidayEnd = DateTime.FromOADate(dHolidayStart.ToOADate() + 0.9993055555555556) '23:59

			If chkPartial.CheckState = CheckState.Checked Then
                If IsDate(txtStartTime.Text) And IsDate(txtEndTime.Text) Then
                    ' A time-only string parses onto the OLE Automation base day, so its OA value
                    ' is just the day fraction (09:30 gives about 0.3958), which is added to the
                    ' holiday's midnight.
                    dHolidayStart = DateTime.FromOADate(dHolidayStart.ToOADate() + CDate(txtStartTime.Text).ToOADate())
                    ' dHolidayStart already holds the start time here, so .Date brings it back to
                    ' midnight before the end time is added.
                    dHolidayEnd = DateTime.FromOADate(dHolidayStart.Date.ToOADate() + CDate(txtEndTime.Text).ToOADate())
                    bPartial = True
				Else
                MsgBox("A valid time must be entered for a partial holiday to be saved.", MsgBoxStyle.Critical, "Invalid Date")
                Exit Sub
				End If
			End If
			
			' This does not run after the invalid-time message; nothing is saved in that case.
			moParent.SaveHoliday(msCountry, msExchange, dHolidayStart, dHolidayEnd, bPartial)
		Else
            MsgBox("A valid date must be entered for a holiday to be saved.", MsgBoxStyle.Critical, "Invalid Date")
		End If
	End Sub
End Class
