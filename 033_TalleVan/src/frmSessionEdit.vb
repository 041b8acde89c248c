''' <summary>
''' Edits one session of a CExchange, or adds a new one, through a modal-style form. Initialize must
''' run first: it loads values into the module fields, fills the controls, and only then sets
''' mbInitialized, so the change handlers ignore its own filling. After that each control's handler
''' copies valid input back into a field and sets mbDirty. Save calls SaveData, which writes the
''' fields back only when something changed or a session is being added; Cancel closes without
''' writing.
''' </summary>
Friend Class frmSessionEdit
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by every instance, so in add mode the times shown are whatever the last instance
    ''' loaded or typed.
    ''' </summary>
    Private Shared mdStartTime As DateTime
    Private Shared mdEndTime As DateTime
	Private moExchange As CExchange
	Private mnSession As Integer
	Private msName As String
	Private mnStartWDay As Integer
	Private mnEndWDay As Integer
	Private mbDirty As Boolean
	Private mbAdding As Boolean
	Private mbInitialized As Boolean

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub

	Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
		' Adding always saves, so pressing Save on an untouched add form still creates a session.
		If mbDirty Or mbAdding Then
			SaveData()
		End If
		Me.Close()
	End Sub

	Public Function Initialize(ByRef oExchange As CExchange, ByVal nSession As Integer, ByVal bAdd As Boolean) As Boolean

        mbInitialized = False

        If bAdd Then
            mbAdding = True
            msName = ""
            If oExchange.SessionCount <= 0 Then
                mnStartWDay = eWDay.wdMonday
                mnEndWDay = eWDay.wdMonday
            Else
                ' The new session defaults to the weekday after the last session's days, e.g. a
                ' last start of Friday gives Saturday, and Saturday wraps to Sunday.
                mnStartWDay = oExchange.GetSessionStartWDay(oExchange.SessionCount - 1) + 1
                If mnStartWDay > eWDay.wdSaturday Then mnStartWDay = eWDay.wdSunday
                mnEndWDay = oExchange.GetSessionEndWDay(oExchange.SessionCount - 1) + 1
                If mnEndWDay > eWDay.wdSaturday Then mnEndWDay = eWDay.wdSunday
            End If
        Else
            ' An out-of-range index closes the form before any control is filled, leaving
            ' mbInitialized False.
            If nSession < 0 Or nSession >= oExchange.SessionCount Then
                Me.Close()
                Exit Function
            End If

            With oExchange
                msName = .GetSessionName(nSession)
                mnStartWDay = .GetSessionStartWDay(nSession)
                mnEndWDay = .GetSessionEndWDay(nSession)
                mdStartTime = .GetSessionStartTime(nSession)
                mdEndTime = .GetSessionEndTime(nSession)
            End With
            mnSession = nSession
        End If

		moExchange = oExchange

		txtSessionName.Text = msName
		' Combo indexes are zero-based while weekday values start one higher; the combo handlers
		' add the 1 back.
		cboStartDay.SelectedIndex = mnStartWDay - 1
		txtStartTime.Text = CStr(mdStartTime)
		cboEndDay.SelectedIndex = mnEndWDay - 1
        txtEndTime.Text = CStr(mdEndTime)

        mbDirty = False
        mbInitialized = True

    End Function

    Private Sub SaveData()

        If Not mbAdding Then
            With moExchange
                .SetSessionName(mnSession, msName)
                .SetSessionStartWDay(mnSession, mnStartWDay)
                .SetSessionStartTime(mnSession, mdStartTime)
                .SetSessionEndWDay(mnSession, mnEndWDay)
                .SetSessionEndTime(mnSession, mdEndTime)
                mbDirty = False
            End With
        Else
            With moExchange
                ' Only hour and minute are passed, so any seconds in the typed times are dropped.
                .AddSession(mnStartWDay, Hour(mdStartTime), Minute(mdStartTime), mnEndWDay, Hour(mdEndTime), Minute(mdEndTime))
                ' The added session is taken to be the last one, so it is named by index
                ' SessionCount - 1.
                .SetSessionName(.SessionCount - 1, msName)
                mbDirty = False
            End With
        End If
    End Sub

	Private Sub txtEndTime_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEndTime.TextChanged
		
		If Not mbInitialized Then Exit Sub
        ' Text that is not a valid date leaves the previous time and the dirty flag unchanged.
        If IsDate(txtEndTime.Text) Then

            mdEndTime = CDate(txtEndTime.Text)
            mbDirty = True
        End If

	End Sub

	Private Sub txtSessionName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSessionName.TextChanged

		If Not mbInitialized Then Exit Sub
        msName = txtSessionName.Text
        mbDirty = True
        
	End Sub

	Private Sub txtStartTime_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStartTime.TextChanged
		
		If Not mbInitialized Then Exit Sub
		If IsDate(txtStartTime.Text) Then
            
            mdStartTime = CDate(txtStartTime.Text)
            mbDirty = True
        End If
        
	End Sub

	Private Sub cboEndDay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboEndDay.SelectedIndexChanged
		
		If Not mbInitialized Then Exit Sub
        mnEndWDay = cboEndDay.SelectedIndex + 1
        mbDirty = True
        
	End Sub

	Private Sub cboStartDay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboStartDay.SelectedIndexChanged
		
		If Not mbInitialized Then Exit Sub
		mnStartWDay = cboStartDay.SelectedIndex + 1
        mbDirty = True
        
    End Sub
End Class
