' Holds one set of proxy settings (enabled flag, host, port, proxy type, login and password),
' reads and writes them in a section of a PelviLix.CIni, and converts a proxy type to and from
' display text. The properties are read-only, so the state changes only through the constructor,
' Load and EditSettings. EditSettings fills a dialog from the fields and, on OK, hands them to
' GetValues and then calls Save.
Imports CallaRo.modLocalize

Friend Class CProxySettings
	''' <summary>
	''' Values run 0 to 8 in order; MaxEnum follows FtpOpen and serves as the inclusive upper bound
	''' of the loop in ProxyTypeFromString.
	''' </summary>
	Public Enum enuProxyType
		None = 0
		Socks4
		Socks4a
		Socks5
		HttpConnect
		FtpSite
		FtpUser
		FtpOpen
		MaxEnum
	End Enum

	Private mbProxyEnabled As Boolean = False
	Private msProxyHost As String = ""
	Private mnProxyPort As Integer = 0
	Private mnProxyType As enuProxyType = enuProxyType.None
	Private msProxyLogin As String = ""
	Private msProxyPassword As String = ""


	Public Overloads Shared Function ProxyTypeToString(ByVal nProxyType As enuProxyType) As String
		Select Case nProxyType
			Case enuProxyType.None : Return TL("None")
			Case enuProxyType.Socks4 : Return TL("Socks 4")
			Case enuProxyType.Socks4a : Return TL("Socks 4A")
			Case enuProxyType.Socks5 : Return TL("Socks 5")
			Case enuProxyType.HttpConnect : Return TL("HTTP Connect")
			Case enuProxyType.FtpSite : Return TL("FTP Site")
			Case enuProxyType.FtpUser : Return TL("FTP User")
			Case enuProxyType.FtpOpen : Return TL("FTP Open")
			' Values outside the listed cases show their number, e.g. MaxEnum gives "Unknown
			' proxytype(8)", and the text is not passed through TL.
			Case Else : Return "Unknown proxytype(" & CStr(CInt(nProxyType)) & ")"
		End Select
	End Function
	Public Overloads Shared Function ProxyTypeFromString(ByVal sProxyType As String) As enuProxyType
		' Each value, MaxEnum included, is compared with the trimmed input, ignoring case; the
		' first match wins, and no match yields None.
		For nProxyType As enuProxyType = enuProxyType.None To enuProxyType.MaxEnum
			If StrComp(ProxyTypeToString(nProxyType), sProxyType.Trim, CompareMethod.Text) = 0 Then
				Return nProxyType
			End If
		Next
		Return enuProxyType.None
	End Function

	Public ReadOnly Property ProxyEnabled() As Boolean
		Get
			Return mbProxyEnabled
		End Get
	End Property
	Public ReadOnly Property ProxyHost() As String
		Get
			Return msProxyHost
		End Get
	End Property
	Public ReadOnly Property ProxyPort() As Integer
		Get
			Return mnProxyPort
		End Get
	End Property
	Public ReadOnly Property ProxyType() As enuProxyType
		Get
			Return mnProxyType
		End Get
	End Property
	Public ReadOnly Property ProxyLogin() As String
		Get
			Return msProxyLogin
		End Get
	End Property
	Public ReadOnly Property ProxyPassword() As String
		Get
			Return msProxyPassword
		End Get
	End Property

	''' <summary>
	''' Keeps the field defaults: disabled, empty host, port 0, type None.
	''' </summary>
	Public Sub New()
	End Sub
	Public Sub New(ByVal bProxyEnabled As Boolean, ByVal sProxyHost As String, ByVal nProxyPort As Integer, _
			ByVal nProxyType As enuProxyType, ByVal sProxyLogin As String, ByVal sProxyPassword As String)
		mbProxyEnabled = bProxyEnabled
		msProxyHost = sProxyHost
		mnProxyPort = nProxyPort
		mnProxyType = nProxyType
		msProxyLogin = sProxyLogin
		msProxyPassword = sProxyPassword
	End Sub
	Public Sub Load(ByVal oIni As PelviLix.CIni, ByVal sSection As String)
		mbProxyEnabled = oIni.LoadData(sSection, "ProxyEnabled", False)
		msProxyHost = oIni.LoadData(sSection, "ProxyHost", "")
		mnProxyPort = oIni.LoadData(sSection, "ProxyPort", 0)
		' Stored as an integer and cast without a range check, so a stored 42 becomes a type that
		' ProxyTypeToString shows as unknown.
		mnProxyType = CType(oIni.LoadData(sSection, "ProxyType", 0), enuProxyType)
		msProxyLogin = oIni.LoadData(sSection, "ProxyLogin", "")
		msProxyPassword = oIni.LoadData(sSection, "ProxyPassWord", "")
	End Sub
	Public Sub Save(ByVal oIni As PelviLix.CIni, ByVal sSection As String)
		oIni.SaveData(sSection, "ProxyEnabled", mbProxyEnabled)
		oIni.SaveData(sSection, "ProxyHost", msProxyHost)
		oIni.SaveData(sSection, "ProxyPort", mnProxyPort)
		' Written as an integer so that Load's cast can read it back.
		oIni.SaveData(sSection, "ProxyType", CInt(mnProxyType))
		oIni.SaveData(sSection, "ProxyLogin", msProxyLogin)
		oIni.SaveData(sSection, "ProxyPassWord", msProxyPassword)
	End Sub

	Public Sub EditSettings(ByVal oIni As PelviLix.CIni, ByVal sSection As String)
		Dim frm As New frmProxySettings
		frm.Initialize(mbProxyEnabled, msProxyHost, mnProxyPort, mnProxyType, msProxyLogin, msProxyPassword)
		' On Cancel the fields and the ini stay unchanged.
		If frm.ShowDialog = DialogResult.OK Then
			frm.GetValues(mbProxyEnabled, msProxyHost, mnProxyPort, mnProxyType, msProxyLogin, msProxyPassword)
			Save(oIni, sSection)
		End If
		' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
		frm.Dispose()
	End Sub
End Class
