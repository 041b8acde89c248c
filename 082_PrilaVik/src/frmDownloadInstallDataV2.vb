' Prompts the user to download and install OmniData history and shows the resulting download size.
' The choice is either full history for selected groups or data for the Focus List symbols only.
' Initialize sets the message, stores each install size in the Tag of its option or check box, and
' preselects choices according to authorization. Every change to the selection runs
' UpdateDownloadSize, which reads those Tags back, so Initialize must run before the size shown is
' meaningful.
Imports CallaRo

Friend Class frmDownloadInstallDataV2
	
	Inherits CallaRo.frmBase
	
	
	
	' Check what dataset we need to be downloaded and what their size is.
	Public Sub Initialize(bUsingOmniDataFeed As Boolean, bOutdated As Boolean, _
                          nFullStocksInstallSize As Long, nSmallStocksInstallSize As Long, _
                          nFundsInstallSize As Long, nFullStocksFundsInstallSize As Long, _
                          nOptionableInstallSize As Long)
		
		If bOutdated Then
			Me.lblMessage.Text = modLocalize.TL("We've detected that your OmniData history is outdated. Do you want to download and install the latest version now?")
		Else
			Me.lblMessage.Text = modLocalize.TL("We've detected that you don't have OmniData history installed. Do you want to download and install it now?")
		End If
		
		Me.chkOptionsFull.Enabled = goSecurity.AuthorizedOptionsModule() OrElse goSecurity.AuthorizedOptionsModule2()
		' The combined stocks-and-funds size is kept on the option button and used instead of
		' adding the two separate sizes.
		Me.optYesFull.Tag = nFullStocksFundsInstallSize
		Me.chkStocksIndexesFull.Tag = nFullStocksInstallSize
        Me.chkMutualFundsFull.Tag = nFundsInstallSize
		Me.chkOptionsFull.Tag = nOptionableInstallSize
		
		' Set up check boxes
        If goSecurity.AuthorizedRecurring Then
            Me.optDownloadDataFL.Checked = True
        Else
            Me.optYesFull.Checked = True
            Me.chkStocksIndexesFull.Checked = True
            Me.chkOptionsFull.Checked = goSecurity.AuthorizedOptionsModule() OrElse goSecurity.AuthorizedOptionsModule2()
        End If

		' An explicit call is needed because assigning a value that is already set raises no
		' CheckedChanged event, which would leave the label unfilled.
		UpdateDownloadSize()
		
	End Sub
	
	Private Sub optBoxes_CheckedChanged(sender As Object, e As EventArgs) Handles optYesFull.CheckedChanged, optDownloadDataFL.CheckedChanged
		
		UpdateDownloadSize()
		
	End Sub
	
	
	''' <summary>
	''' Ticking or unticking any full-history group switches to the full-history option, so the
	''' group boxes always drive the size shown.
	''' </summary>
	Private Sub chkFullCheckBoxes_CheckedChanged(sender As Object, e As EventArgs) Handles chkStocksIndexesFull.CheckedChanged, chkOptionsFull.CheckedChanged, chkMutualFundsFull.CheckedChanged
		
		Me.optYesFull.Checked = True
		UpdateDownloadSize()
		
	End Sub
	
	Private Sub chkSmallCheckBoxes_CheckedChanged(sender As Object, e As EventArgs)
		
		Me.optDownloadDataFL.Checked = True
		UpdateDownloadSize()
		
	End Sub
	
	Private Sub UpdateDownloadSize()
		
		Dim nTotalSize As Long
		
		' Focus List data shows 0 MB. Under full history with neither stocks nor funds ticked,
		' only the options size counts: options of 52428800 give 50 MB.
		If optDownloadDataFL.Checked Then
			nTotalSize = 0
		ElseIf optYesFull.Checked Then
			If chkStocksIndexesFull.Checked And chkMutualFundsFull.Checked Then
				nTotalSize = CLng(Me.optYesFull.Tag)
            ElseIf Me.chkStocksIndexesFull.Checked Then
                nTotalSize = CLng(Me.chkStocksIndexesFull.Tag)
            ElseIf Me.chkMutualFundsFull.Checked Then
                nTotalSize = CLng(Me.chkMutualFundsFull.Tag)
            End If

            If chkOptionsFull.Checked Then
                nTotalSize = nTotalSize + CLng(Me.chkOptionsFull.Tag)
            End If
        End If
		
		' Integer division truncates to whole units of 1048576 bytes, so 157286399 shows as 149
		' MB.
		Me.lblDownloadSize.Text = CStr(nTotalSize \ 1048576) & " MB"
		
	End Sub
	
    Protected Overrides Sub TranslateForm()

        Me.cmdCancel.Text = modLocalize.TL("&Cancel")
        Me.cmdOK.Text = modLocalize.TL("&OK")
		
		Me.optDownloadDataFL.Text = modLocalize.TL("Download data for the symbols in my Focus List")
		Me.optYesFull.Text = modLocalize.TL("Yes, install Full History for:")
		Me.chkStocksIndexesFull.Text = modLocalize.TL("US Stocks && Indexes")
		Me.chkMutualFundsFull.Text = modLocalize.TL("US Mutual Funds")
        Me.chkOptionsFull.Text = modLocalize.TL("US Options Modeling Data")

    End Sub
	
End Class
