Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports CallaRo
Imports VeltaDor
Imports Xunit

' 101's stand-in answers as CWebComm reads them: the web service's stand-in (stubs/GaltaToService) is
' started on a free local port, OTWeb.INI's [GaltaTo] Url in a UserAppPath of the test's own points
' CWebComm at it.
Public Class VeltaDorTests
    Implements IDisposable

    Private ReadOnly moService As HttpListener
    Private ReadOnly msUserAppPath As String = Path.Combine(Path.GetTempPath(), "VeltaDorTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msOldUserAppPath As String = PelviLix.modAppUtils.UserAppPath

    Public Sub New()
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim nPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        moService = GaltaToService.Service.Start(nPort)
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Database"))
        File.WriteAllText(Path.Combine(msUserAppPath, "Database", "OTWeb.INI"), "[GaltaTo]" & vbCrLf & "Url=http://127.0.0.1:" & nPort & "/galtato.asmx" & vbCrLf)
        PelviLix.modAppUtils.UserAppPath = msUserAppPath
        modOTError.ResetError()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moService.Close()
        PelviLix.modAppUtils.UserAppPath = msOldUserAppPath
        Directory.Delete(msUserAppPath, True)
    End Sub

    ' Each check is answered, and answered No (a call that fails would take the "assume OK" path: True)
    <Fact>
    Public Sub ChecksAreRefused()
        Using oWebComm As New CWebComm
            Dim asCodes() As String = {"A-1", "B-2", "C-3"}, abValid() As Boolean = Nothing
            Assert.False(oWebComm.CheckRegCodes(asCodes, 7, 99, abValid))
            Assert.Equal(New Boolean() {False, False, False}, abValid)
            abValid = Nothing
            Assert.False(oWebComm.CheckCDKeys(asCodes, 99, abValid))
            Assert.Equal(New Boolean() {False, False, False}, abValid)
            Assert.False(oWebComm.DoSubscriptionCheck("id", "pw", "A-1"))
            Assert.False(oWebComm.HasBrokerageAgreement("id", "pw"))
            Assert.False(oWebComm.HasTorbeToAgreement("id", "pw"))
            Dim sKey As String = "old"
            Assert.False(oWebComm.GetBrokerageKey("id", "pw", sKey))
            Assert.Equal("", sKey)
            Dim nCustNum As Integer = 5, bGX As Boolean, sPW As String = "", sName As String = "", asKeys() As String = Nothing, nKeys As Integer
            Assert.False(oWebComm.GetCustInfo("id", "pw", nCustNum, bGX, sPW, sName, asKeys, nKeys))
            Assert.Equal({0, 0}, {nCustNum, nKeys})
            Dim dCutoff As Date = #3/1/2020#
            Assert.False(oWebComm.DowJonesAgreementSigned(7, "id", False, dCutoff))
            Assert.False(oWebComm.CurrentClubMember("id", "pw"))
            Assert.Equal(0, oWebComm.CreateNewCustomerRecord("product", "", ""))
            oWebComm.SetLicenseKeyOwner(7, "product", "KEY")
            Assert.Equal(0, oWebComm.GetLicenseKeyOwner("product", "KEY"))
        End Using
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    ' No corrections, no settings, an empty earnings calendar, no new messages
    <Fact>
    Public Sub DataCallsAnswerEmpty()
        Using oWebComm As New CWebComm
            Dim dPosted As Date = #1/5/2024#
            Dim colCorrections As List(Of CDataCorrection) = oWebComm.GetOmniDataCorrections(#1/1/2024#, dPosted)
            Assert.Empty(colCorrections)
            Assert.Equal(#1/5/2024#, dPosted)
            Assert.Equal(0, oWebComm.GetOmniDataSettingsV2(7).Count)
            Dim asSymbols() As String = Nothing, adPosted() As Date = Nothing, adReport() As Date = Nothing, afEstimate() As Single = Nothing
            Dim dLastPost As Date = #2/1/2024#, sError As String = Nothing
            Assert.True(oWebComm.GetEarningsCalendar(7, #1/1/2024#, asSymbols, adPosted, adReport, afEstimate, dLastPost, sError))
            Assert.Empty(asSymbols)
            ' With any new message the notice would ask the (here missing) signal watch for the main window
            oWebComm.CheckForNewMessages(Nothing, Path.Combine(msUserAppPath, "OT.INI"), "http://127.0.0.1/messages/", 7)
            Assert.Equal("dflt", oWebComm.GetAppSetting(7, "app", "section", "item", "dflt"))
        End Using
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    ' Usage and reports are accepted: a session of its own, no fault on the calls that return nothing
    <Fact>
    Public Sub LoggingCallsAreAccepted()
        Using oWebComm As New CWebComm
            Dim sSession As String = oWebComm.LogStartApp(7, "product", "1.0", "client")
            Assert.False(String.IsNullOrEmpty(sSession))
            Assert.NotEqual(sSession, oWebComm.LogStartApp(7, "product", "1.0", "client"))
            oWebComm.LogAppActivity("", 7, "product", "1.0", "run", "a run")
            oWebComm.LogStopApp(sSession)
            Assert.False(String.IsNullOrEmpty(oWebComm.LogStartAutoTradeSession(7, "os", "product", "1.0", "pc", "mail", "broker", "profile", "method")))
            Assert.True(oWebComm.SetDataFeed(7, "feed", ""))
            Assert.True(oWebComm.SetTradeType(7, True))
        End Using
        Assert.False(modOTError.ErrorOccurred())
    End Sub

End Class
