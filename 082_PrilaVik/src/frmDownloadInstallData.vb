' Asks whether to download and install OmniData history and shows how large the chosen download
' is. Initialize sets the message, stores the three install sizes in control Tags and preselects
' full history. Every option or checkbox change then recomputes the size label from those Tags.
' TranslateForm supplies the localized captions.
Option Explicit On

Imports CallaRo

Friend Class frmDownloadInstallData
    Inherits frmBase

    Public Sub Initialize(ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean, _
    ByVal nFullStocksInstallSize As Long, ByVal nFullStocksFundsInstallSize As Long, ByVal nOptionableInstallSize As Long)

        If bOutdated Then
            lblMessage.Text = TL("We've detected that your OmniData history is outdated. Do you want to download and install the latest version now?")
        Else
            lblMessage.Text = TL("We've detected that you don't have OmniData history installed. Do you want to download and install it now?")
        End If
        ' The options checkbox is both enabled and preselected only when the options module is
        ' authorized.
        chkOptionsFull.Enabled = goSecurity.AuthorizedOptionsModule
        ' Sizes are kept in Tag so UpdateDownloadSize can read them on later events.
        optYesEverything.Tag = nFullStocksFundsInstallSize
        chkStocksIndexesFull.Tag = nFullStocksInstallSize
        chkOptionsFull.Tag = nOptionableInstallSize

        optYesFull.Checked = True
        chkStocksIndexesFull.Checked = True
        chkOptionsFull.Checked = goSecurity.AuthorizedOptionsModule

        Me.UpdateDownloadSize()

    End Sub

    Private Sub optBoxes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optYesFull.CheckedChanged, optYesEverything.CheckedChanged
        UpdateDownloadSize()
    End Sub

    Private Sub chkFullCheckBoxes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStocksIndexesFull.CheckedChanged, chkOptionsFull.CheckedChanged
        ' Ticking either checkbox selects the full-history option, so that checkbox choice is what
        ' gets sized.
        optYesFull.Checked = True
        UpdateDownloadSize()
    End Sub

    Private Sub UpdateDownloadSize()

        Dim nDownloadSize As Long

        If optNo.Checked Then
            nDownloadSize = 0
        ElseIf optYesFull.Checked Then
            ' This assigns rather than adds, so with stocks unchecked the total starts at zero and
            ' holds only the options size.
            If chkStocksIndexesFull.Checked Then nDownloadSize = chkStocksIndexesFull.Tag
            If chkOptionsFull.Checked Then nDownloadSize = nDownloadSize + CLng(chkOptionsFull.Tag)
        Else
            nDownloadSize = optYesEverything.Tag
        End If

        ' Integer division by 1048576 truncates to whole megabytes, so 1572864 shows as "1 MB".
        lblDownloadSize.Text = (nDownloadSize \ 1048576) & " MB"

    End Sub

    Protected Overrides Sub TranslateForm()

        cmdCancel.Text = TL("&Cancel")
        cmdOK.Text = TL("&OK")
        optNo.Text = TL("No, I'll Download it Manually/Install from CD")
        optYesFull.Text = TL("Yes, install Full History for:")
        chkStocksIndexesFull.Text = TL("US Stocks && Indexes")
        chkOptionsFull.Text = TL("US Options Modeling Data")
        optYesEverything.Text = TL("Yes, lnstall Everything (Stocks, Funds, Options)")

    End Sub

End Class
