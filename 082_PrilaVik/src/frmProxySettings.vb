' Edits proxy settings in a modal dialog. The caller fills the fields with Initialize, shows the
' form, and reads the edited values back with GetValues when the result is OK. The OK button sets
' that result only after ValidateInput accepts the port, host and type. Ticking or clearing the
' enabled box switches the other inputs on or off. GetValues turns the port text into a number
' with CInt, so it depends on that validation having passed.
Imports CallaRo.modLocalize

Friend Class frmProxySettings
    Inherits System.Windows.Forms.Form

    Public Sub Initialize(ByVal bProxyEnabled As Boolean, _
                ByVal sProxyHost As String, ByVal nProxyPort As Integer, _
                ByVal nProxyType As CProxySettings.enuProxyType, _
                ByVal sProxyLogin As String, ByVal sProxyPassword As String)


        ' Assigning Checked raises chkEnabled_CheckedChanged only when the value actually changes.
        chkEnabled.Checked = bProxyEnabled
        txtProxyHost.Text = sProxyHost
        txtProxyPort.Text = nProxyPort.ToString
        txtProxyUserID.Text = sProxyLogin
        txtProxyPassword.Text = sProxyPassword

        ' Clearing first keeps the list from gaining duplicate entries if Initialize is called
        ' more than once on the same form.
        cmbProxyType.Items.Clear()
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.None))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.FtpOpen))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.FtpSite))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.FtpUser))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.HttpConnect))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.Socks4))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.Socks4a))
        cmbProxyType.Items.Add(CProxySettings.ProxyTypeToString(CProxySettings.enuProxyType.Socks5))

        ' The current type is selected by its text, so this relies on ProxyTypeToString returning
        ' the same string that was added to the list above.
        cmbProxyType.Text = CProxySettings.ProxyTypeToString(nProxyType)

        TranslateForm()


    End Sub

    Public Sub GetValues(ByRef bProxyEnabled As Boolean, _
                ByRef sProxyHost As String, ByRef nProxyPort As Integer, _
                ByRef nProxyType As CProxySettings.enuProxyType, _
                ByRef sProxyLogin As String, ByRef sProxyPassword As String)

        ' The port text is trimmed here. CInt throws on non-numeric text and rounds fractions (for
        ' example, "80.6" becomes 81), so this method is meant to run after ValidateInput has
        ' accepted the form.
        Dim str As String = txtProxyPort.Text.Trim


        bProxyEnabled = chkEnabled.Checked
        sProxyHost = txtProxyHost.Text.Trim
        nProxyPort = CInt(str)
        ' This reverses the ProxyTypeToString mapping used to fill the list, turning the shown
        ' text back into the enum value.
        nProxyType = CProxySettings.ProxyTypeFromString(cmbProxyType.Text)
        sProxyLogin = txtProxyUserID.Text.Trim
        sProxyPassword = txtProxyPassword.Text.Trim

    End Sub
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' If validation fails, the dialog stays open with the warning shown, and DialogResult is
        ' left unchanged.
        If Me.ValidateInput Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    Private Sub chkEnabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnabled.CheckedChanged
        ' A disabled proxy leaves every other field greyed out. The fields keep their values, so
        ' GetValues still returns them.
        Me.txtProxyHost.Enabled = chkEnabled.Checked
        Me.txtProxyPort.Enabled = chkEnabled.Checked
        Me.cmbProxyType.Enabled = chkEnabled.Checked
        Me.txtProxyUserID.Enabled = chkEnabled.Checked
        Me.txtProxyPassword.Enabled = chkEnabled.Checked

    End Sub
    ''' <summary>
    ''' Each failing check shows a message and leaves through Exit Function, which returns the
    ''' default False. The port checks run even when the proxy is disabled, so "70000" is refused:
    ''' it passes IsNumeric but exceeds 65535.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        
        If Not IsNumeric(txtProxyPort.Text) Then
            MsgBox(TL("The proxy port needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' Zero passes this check; negative values and values above 65535 are refused.
        If CDbl(txtProxyPort.Text) < 0 OrElse CDbl(txtProxyPort.Text) > 65535 Then
            MsgBox(TL("The proxy port needs to be a positive number!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' Host and type are required only when the proxy is enabled. A type that parses to None
        ' counts as not chosen.
        If chkEnabled.Checked Then
            If Me.txtProxyHost.Text.Trim.Length = 0 Then
                MsgBox(TL("The proxy host needs to be specified!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If

            If CProxySettings.ProxyTypeFromString(Me.cmbProxyType.Text) = CProxySettings.enuProxyType.None Then
                MsgBox(TL("A valid proxy type needs to be specified!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If


        Return True
    End Function

    ''' <summary>
    ''' Translate all labels and tooltips of the form.
    ''' </summary>
	Private Sub TranslateForm()
        ' Every caption and tooltip goes through TL, so the whole form follows the active
        ' language.
        Me.Text = TL("Proxy Settings")

        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")
        Me.chkEnabled.Text = TL("&Enable Proxy")
        Me.lblProxyHost.Text = TL("Proxy Host:")
        Me.lblProxyPort.Text = TL("Proxy Port:")
        Me.lblProxyType.Text = TL("Proxy Type:")
        Me.lblProxyUserID.Text = TL("Proxy User ID:")
        Me.lblProxyPassword.Text = TL("Proxy Password:")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(chkEnabled, TL("Enable the usage of a proxy."))
        ToolTip1.SetToolTip(txtProxyHost, TL("Enter the proxy host to use."))
        ToolTip1.SetToolTip(txtProxyPort, TL("Enter the proxy port to use."))
        ToolTip1.SetToolTip(cmbProxyType, TL("Select the proxy type to use."))
        ToolTip1.SetToolTip(txtProxyUserID, TL("Enter the User ID to connect to the proxy."))
        ToolTip1.SetToolTip(txtProxyPassword, TL("Enter the Password to connect to the proxy."))

    End Sub

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

End Class
