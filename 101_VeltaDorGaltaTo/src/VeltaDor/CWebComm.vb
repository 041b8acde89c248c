Imports VeltaDor.GaltaTo
Imports System.Threading
Imports PelviLix
Imports System.Globalization
Imports CallaRo

Namespace Global.VeltaDor
<ComClass("892A6DAA-A217-4B99-9C69-7E4DF1225775", "0F465A23-807F-4B72-8887-F7C3896CA907")> _
Public Class CWebComm
    Implements IDisposable

#Region "Private Declarations - Constants"

    Private Const INI_SECTION_NOTIFICATIONS As String = "MessageCenterNotifications"
    Private Const INI_ITEM_NOTIFY_SUBSCRIPTIONS As String = "NotifyOfSubscriptions"
    Private Const INI_ITEM_NOTIFY_EDUCATION As String = "NotifyOfEducation"
    Private Const INI_ITEM_NOTIFY_OFFERS As String = "NotifyOfOffers"

    Private Const MESSAGE_TYPE_OFFERS As Integer = 1
    Private Const MESSAGE_TYPE_SUBSCRIPTIONS As Integer = 2
    Private Const MESSAGE_TYPE_ADMINISTRATIVE As Integer = 3
    Private Const MESSAGE_TYPE_EDUCATION As Integer = 4

    Private Const TIME_OUT As Int32 = 5
    Private Const TIME_OUT_LONG As Int32 = 10

#End Region

#Region "Private Declarations - Variables"

    Private moGaltaTo As GaltaTo.GaltaTo
    Private mbCheckedMessages As Boolean


#End Region

#Region "Constructors / Destructors"

    Public Sub New()
        MyBase.New()

        moGaltaTo = New GaltaTo.GaltaTo()
        moGaltaTo.Url = CIni.LoadStringFromIni(UserAppPath & "\Database\OTWeb.INI", "GaltaTo", "Url", "https://www.vendor.example/webservice/webservice.asmx")
        moGaltaTo.Timeout = TIME_OUT * 1000

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        If (Not (moGaltaTo) Is Nothing) Then
            moGaltaTo.Dispose()
        End If

        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region "API Functions To Web Service"

    Private Const OT_SITE_KEY As String = "YOUR_SITE_KEY"

    ''' <summary>
    ''' Check the registration code(s) with with the OT web site.
    ''' </summary>
    ''' <param name="asRegCodes">List of Reg Codes to check.</param>
    ''' <param name="lCustNum">Customer number.</param>
    ''' <param name="lComputerID">Computer Id of the caller.</param>
    ''' <param name="abValid">Array of boolean values indicating if the reg code is </param>
    ''' <returns>True if the call was made and abValid was set, else false.</returns>
    Public Function CheckRegCodes(ByRef asRegCodes() As String, _
        ByVal lCustNum As Integer, _
        ByVal lComputerID As Integer, _
        ByRef abValid() As Boolean) As Boolean

        Try

            Dim result = moGaltaTo.BeginCheckRegCodes(asRegCodes, lCustNum, lComputerID, abValid, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(60))
            If result.IsCompleted Then
                Return moGaltaTo.EndCheckRegCodes(result, abValid)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Check the CD key(s) with the OT web site.
    ''' </summary>
    ''' <param name="asCDKeys">List of CD Keys to check.</param>
    ''' <param name="lComputerID">Computer Id of the caller.</param>
    ''' <param name="abValid">Array of boolean values indicating if the reg code is </param>
    ''' <returns>True if the call was made and abValid was set, else false.</returns>
    Public Function CheckCDKeys(ByRef asCDKeys() As String, _
        ByVal lComputerID As Integer, _
        ByRef abValid() As Boolean) As Boolean

        Try
            Dim result = moGaltaTo.BeginCheckCDKeys(asCDKeys, lComputerID, abValid, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT_LONG))
            If result.IsCompleted Then
                Return moGaltaTo.EndCheckRegCodes(result, abValid)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Checks if the user's subscription to the web site
    ''' is still active and up to date.
    ''' </summary>
    ''' <param name="sDalrizaID">The user's Dalriza ID.</param>
    ''' <param name="sDalrizaPW">The user's Dalriza password.</param>
    ''' <param name="sCDKey">The product's CD key to check on.</param>
    ''' <returns>True if a subscription has been purchased and FALSE if not.</returns>
    Public Function DoSubscriptionCheck(ByVal sDalrizaID As String, _
            ByVal sDalrizaPW As String, _
            ByVal sCDKey As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginDoSubscriptionCheck(sDalrizaID, sDalrizaPW, sCDKey, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndDoSubscriptionCheck(result)
            End If
            Return True

        Catch ex As Exception

            LogException(ex, False)

            'If we get an error trying to do the subscription check then
            'assume everything is OK at this point.  If we don't do this
            'and there are problems at our site detecting a valid subscription
            'then every old license will quit working (which could get ugly!).
            Return True

        End Try

    End Function

    Public Function HasBrokerageAgreement(ByVal sDalrizaID As String, _
        ByVal sDalrizaPW As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginHasBrokerageAgreement(sDalrizaID, sDalrizaPW, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndHasBrokerageAgreement(result)
            Else
                Return True
            End If

        Catch ex As Exception

            LogException(ex, False)

            'If we get an error trying to do the check then
            'assume everything is OK at this point.  If we don't do this
            'and there are problems at our site detecting a brokerage agreement
            'then every old license will quit working (which could get ugly!).
            Return True

        End Try

    End Function

    Public Function GetBrokerageKey(ByVal sDalrizaID As String, _
        ByVal sDalrizaPW As String, ByRef sBrokerageKey As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginGetBrokerageKey(sDalrizaID, sDalrizaPW, sBrokerageKey, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndGetBrokerageKey(result, sBrokerageKey)
            Else
                Return False
            End If

        Catch ex As Exception

            LogException(ex, False)

            Return False

        End Try

    End Function

    Public Function HasTorbeToAgreement(ByVal sDalrizaID As String, _
        ByVal sDalrizaPW As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginHasTorbeToAgreement(sDalrizaID, sDalrizaPW, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndHasTorbeToAgreement(result)
            Else
                Return True
            End If

        Catch ex As Exception

            LogException(ex, False)

            'If we get an error trying to do the check then
            'assume everything is OK at this point.  If we don't do this
            'and there are problems at our site detecting an TorbeTo agreement
            'then every old license will quit working (which could get ugly!).
            Return True

        End Try

    End Function

    ''' <summary>
    ''' Update the web site with interesting data from the user.
    ''' </summary>
    ''' <param name="nCustNum">The customer number.</param>
    ''' <param name="sData1">The multi purpose data field.</param>
    ''' <param name="sData2">Another multi purpose data field.</param>
    ''' <returns>True if the call was made, else false.</returns>
    Public Function SetDataFeed(ByVal nCustNum As Integer, _
        ByVal sData1 As String, _
        ByVal sData2 As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginSetDataFeed(nCustNum, sData1, sData2, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndSetDataFeed(result)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Logs the data provider user's login information.  Note that
    ''' the return value indicates the last time the user logged in.
    ''' </summary>
    ''' <param name="sUserId">The user's Id.</param>
    ''' <param name="sServiceType">The data provider's service name.</param>
    ''' <param name="sComputerId">The computer's ComputerId.</param>
    ''' <param name="sStreamServer">The server the user used to access the streaming data.</param>
    ''' <param name="sHistoryServer">The server the user used to access the history data.</param>
    ''' <param name="sCompositeServer">The server the user used to access the composite data.</param>
    ''' <param name="sMisc">Special multipurpose field.</param>
    ''' <returns>The last time the user logged in or MinValue for any error.</returns>
    Public Function LoginUser(ByVal sProvider As String, _
    ByVal sUserId As String, _
    ByVal sServiceType As String, _
    ByVal sProduct As String, _
    ByVal sProductVersion As String, _
    ByVal sAPIVersion As String, _
    ByVal sOSVersion As String, _
    ByVal sComputerId As String, _
    ByVal sStreamServer As String, _
    ByVal sHistoryServer As String, _
    ByVal sCompositeServer As String, _
    ByVal sMisc As String) As Date

        Try

            Dim result = moGaltaTo.BeginLoginUser(sProvider, sUserId, sServiceType, sProduct, sProductVersion,
                sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndLoginUser(result)
            Else
                Return Nothing
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Logs the data provider user's logout information.  Note that
    ''' the return value indicates the last time the user logged in.
    ''' </summary>
    ''' <param name="sUserId">The user's Id.</param>
    ''' <param name="dLoginDate">The date and time of the login for which to tie the logout record to.</param>
    ''' <param name="nNumSymbols">The number of symbols that were monitored during this logon session.</param>
    ''' <param name="anSymbolTypes">An array of symbol types that were monitored this session.</param>
    ''' <param name="anPeriodicities">An array of periodicities that were monitored this session.</param>
    ''' <param name="anCompressions">An array of compressions that were monitored this session.</param>
    Public Sub LogoutUser(ByVal sProvider As String, _
    ByVal sUserId As String, _
    ByVal dLoginDate As Date, _
    ByVal nNumSymbols As Integer, _
    ByVal anSymbolTypes() As Short, _
    ByVal anPeriodicities() As Short, _
    ByVal anCompressions() As Short)

        Try

            Dim result = moGaltaTo.BeginLogoutUser(sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities,
                anCompressions, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                moGaltaTo.EndLogoutUser(result)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Sub

    ''' <summary>
    ''' Retrieves the OmniData settings as a String Dictionary.
    ''' </summary>
    Public Function GetOmniDataSettingsV2(ByVal nCustNum As Integer) As Collections.Specialized.StringDictionary

        Try

            Dim result = moGaltaTo.BeginGetOmniDataSettingsV2(nCustNum, Nothing, Nothing, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then

                Dim nNumItems As Integer, i As Integer
                Dim asKey() As String = Nothing
                Dim asValue() As String = Nothing

                nNumItems = moGaltaTo.EndGetOmniDataSettingsV2(result, asKey, asValue)
                Dim nList As New Collections.Specialized.StringDictionary()

                For i = 0 To nNumItems - 1
                    nList.Add(asKey(i), asValue(i))
                Next

                Return nList

            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Returns a list of Data corrections
    ''' </summary>
    Public Function GetOmniDataCorrections(ByVal dSinceDate As Date, ByRef dMostRecendPostedDate As Date) As List(Of CDataCorrection)
        Dim lOriginalTimeout As Integer

        lOriginalTimeout = moGaltaTo.Timeout

        'Since this call could take a while, we don't want to timeout as quickly
        moGaltaTo.Timeout = TIME_OUT_LONG * 1000

        Try

            Dim result = moGaltaTo.BeginGetOmniDataCorrections(dSinceDate, dMostRecendPostedDate, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT_LONG))
            If result.IsCompleted Then

                Dim nNumItems As Integer, i As Integer
                Dim asCountry() As String = Nothing
                Dim asExchange() As String = Nothing
                Dim anSymbolType() As Short = Nothing
                Dim asSymbol() As String = Nothing
                Dim anPeriodicity() As Short = Nothing
                Dim anCompression() As Short = Nothing

                nNumItems = moGaltaTo.EndGetOmniDataCorrections(result, dMostRecendPostedDate,
                    asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression)

                Dim colCorrections As New List(Of CDataCorrection)(nNumItems)

                For i = 0 To nNumItems - 1
                    colCorrections.Add(New CDataCorrection(asCountry(i), asExchange(i), CType(anSymbolType(i), CallaRo.enuSymbolType),
                        asSymbol(i), CType(anPeriodicity(i), CallaRo.enuPeriodicity), anCompression(i)))
                Next

                Return colCorrections

            End If

        Catch ex As Exception

            LogException(ex, False)

        Finally

            moGaltaTo.Timeout = lOriginalTimeout


        End Try

    End Function

    ''' <summary>
    ''' Update the web site with the user's trading rules choice for their strategies.
    ''' </summary>
    ''' <param name="nCustNum">The customer number.</param>
    ''' <param name="bAutomatic">True of automatic trading, False for manual.</param>
    ''' <returns>True if the call was made, else false.</returns>
    Public Function SetTradeType(ByVal nCustNum As Integer, _
        ByVal bAutomatic As Boolean) As Boolean

        Try

            Dim result = moGaltaTo.BeginSetTradeType(nCustNum, bAutomatic, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndSetTradeType(result)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Updates the OT server with recent order execution channel.
    ''' </summary>
    ''' <param name="dOrderDate">The date and time of the order.</param>
    ''' <param name="nCustNum">The customer's id.</param>
    ''' <param name="sBroker">The name of the broker.</param>
    ''' <returns>True if the call was made, else false.</returns>
    Public Function SetOrderExecution(ByVal dOrderDate As Date, _
    ByVal nCustNum As Integer, _
    ByVal sBroker As String, _
    ByVal sAccount As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginSetOrderExecutionByProductEx(dOrderDate, nCustNum, sBroker, GetProductName(), sAccount, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndSetOrderExecutionByProductEx(result)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Sends an e-mail through the server.
    ''' </summary>
    ''' <param name="nCustNum">The customer number of the sender.</param>
    ''' <param name="sFrom">The sender's Email address.</param>
    ''' <param name="sFromName">The sender's name.</param>
    ''' <param name="sTo">The recipient's Email address.</param>
    ''' <param name="sToName">The recipient's name.</param>
    ''' <param name="sSubject">The e-mail's subject.</param>
    ''' <param name="sBody">The e-mail's body message.</param>
    ''' <param name="bHighPriority">True for high, false for normal.</param>
    ''' <returns>True if the call was made, else false.</returns>
    Public Function SendEMail(ByVal nCustNum As Integer, _
        ByVal sFrom As String, _
        ByVal sFromName As String, _
        ByVal sTo As String, _
        ByVal sToName As String, _
        ByVal sSubject As String, _
        ByVal sBody As String, _
        ByVal bHighPriority As Boolean) As Boolean

        Try

            Dim result = moGaltaTo.BeginSendEmail(nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndSendEmail(result)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try


    End Function

    ''' <summary>
    ''' Retrieves all the customer's information based on either the customer number or Dalriza Id.
    ''' </summary>
    ''' <param name="nCustNum">The customer number.</param>
    ''' <param name="bGXTrader">The GXTrader flag - indicates if the Password is an old GXTrader password.</param>
    ''' <param name="sDalrizaId">The Dalriza Id (Email Address).</param>
    ''' <param name="sDalrizaPW">The Dalriza Password.</param>
    ''' <param name="sName">The customer's name.</param>
    ''' <param name="asCDKeys">An array of CDKey values purchased by the customer.</param>
    ''' <returns>True for a successful connection, else false.</returns>
    Public Function GetCustInfo(ByVal sDalrizaID As String, _
        ByVal sPassword As String, _
        ByRef nCustNum As Integer, _
        ByRef bGXTrader As Boolean, _
        ByRef sDalrizaPW As String, _
        ByRef sName As String, _
        ByRef asCDKeys() As String, _
        ByRef nNumKeys As Integer) As Boolean

        Try

            nNumKeys = 0
            asCDKeys = New String() {}

            Dim result = moGaltaTo.BeginGetCustInfoEx(sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Dim rc = moGaltaTo.EndGetCustInfoEx(result, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys)
                nNumKeys = asCDKeys.Length
                Return rc
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    ''' <summary>
    ''' Returns a list of all reg codes and the items that are linked to them that the user
    ''' and his current list of CDKeys have purchased.
    ''' </summary>
    ''' <param name="sDalrizaId">The Dalriza Id (Email Address).</param>
    ''' <param name="sDalrizaPW">The Dalriza Password.</param>
    ''' <param name="anItemCodes">An array of item codes that were purchased.</param>
    ''' <returns>The number of item codes in the anItemCodes array.</returns>
    Public Function GetRegList(ByVal sDalrizaID As String, _
        ByVal sDalrizaPW As String, _
        ByRef anItemCodes() As Integer) As Integer

        Try

            Dim result = moGaltaTo.BeginGetRegList(sDalrizaID, sDalrizaPW, anItemCodes, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndGetRegList(result, anItemCodes)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try
    End Function

    Public Sub CheckForNewMessages(ByVal oSignalWatch As IOTSignalWatch,
                                   ByVal sOTINIPath As String,
                                   ByVal sBaseURL As String,
                                   ByVal nCustNum As Integer)

        Dim oSysTray As IWindowInfo
        Dim bSignalEnabled As Boolean
        Dim bOfferEnabled As Boolean
        Dim bEducationEnabled As Boolean
        Dim nNumEducation As Integer
        Dim nNumOffers As Integer
        Dim nNumSubscriptions As Integer
        Dim nNumAdministrative As Integer
        Dim sMessageURL As String

        Try

            If mbCheckedMessages Then
                Exit Sub
            End If

            'Load the current user's preference settings
            With New CIni(sOTINIPath, "INI")

                bSignalEnabled = .LoadData(INI_SECTION_NOTIFICATIONS, INI_ITEM_NOTIFY_SUBSCRIPTIONS, True)
                bOfferEnabled = .LoadData(INI_SECTION_NOTIFICATIONS, INI_ITEM_NOTIFY_OFFERS, True)
                bEducationEnabled = .LoadData(INI_SECTION_NOTIFICATIONS, INI_ITEM_NOTIFY_EDUCATION, True)
                .Dispose()

            End With

            sMessageURL = sBaseURL & CStr(nCustNum)

            If bSignalEnabled Then
                nNumSubscriptions = NewMessageCount(nCustNum, MESSAGE_TYPE_SUBSCRIPTIONS)
            End If

            If bOfferEnabled Then
                nNumOffers = NewMessageCount(nCustNum, MESSAGE_TYPE_OFFERS)
            End If

            If bEducationEnabled Then
                nNumEducation = NewMessageCount(nCustNum, MESSAGE_TYPE_EDUCATION)
            End If

            nNumAdministrative = NewMessageCount(nCustNum, MESSAGE_TYPE_ADMINISTRATIVE)

            If nNumOffers + nNumSubscriptions + nNumEducation + nNumAdministrative > 0 Then

                'Retrieve the main window details
                oSignalWatch.MainWindowDetails(oSysTray)

                With New frmMessageNotify
                    .ShowNotification(oSysTray.Top + oSysTray.Height, oSysTray.Left + oSysTray.Width, nNumSubscriptions, nNumAdministrative, nNumEducation, nNumOffers, sMessageURL)
                End With

            End If

            mbCheckedMessages = True

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Sub

    ''' <summary>
    ''' Get the Earnings Calendar.
    ''' </summary>
    Public Function GetEarningsCalendar(ByVal nCustNum As Integer,
                                        ByVal dSinceDate As Date,
                                        ByRef asSymbol() As String,
                                        ByRef adDatePosted() As Date,
                                        ByRef adExpectedReportDate() As Date,
                                        ByRef afConsensusEstimate() As Single,
                                        ByRef dLastPostDate As Date,
                                        ByRef sErrorMsg As String) As Boolean

        Try

            Dim result = moGaltaTo.BeginGetEarningsCalendar(nCustNum, OT_SITE_KEY, dSinceDate, asSymbol, adDatePosted,
            adExpectedReportDate, afConsensusEstimate, dLastPostDate, sErrorMsg, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndGetEarningsCalendar(result, asSymbol, adDatePosted, adExpectedReportDate, afConsensusEstimate, dLastPostDate, sErrorMsg)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    Private Function NewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer) As Integer

        Try

            Dim result = moGaltaTo.BeginNewMessageCount(nCustNum, nMessageType, OT_SITE_KEY, Nothing, Nothing)
            WaitForResult(result, TimeSpan.FromSeconds(TIME_OUT))
            If result.IsCompleted Then
                Return moGaltaTo.EndNewMessageCount(result)
            End If

        Catch ex As Exception

            LogException(ex, False)

        End Try

    End Function

    Private Function WaitForResult(ByVal oResult As IAsyncResult,
                                   ByVal nTimeout As TimeSpan) As Boolean

        Try

            Dim dStartTime As Date = Date.Now

            While Not (oResult.IsCompleted)

                If nTimeout < (Date.Now.Subtract(dStartTime)) Then
                    Log(String.Format("Timed out waiting for web service response."))
                    Return False
                Else
                    Thread.Sleep(TIME_OUT_LONG)
                    If (Not (goProcess) Is Nothing) Then
                        goProcess.DoEvents(True)
                    Else
                        Application.DoEvents()
                    End If
                End If

            End While

            Return True

        Catch ex As Exception

            Throw

        End Try

    End Function

    Public Function LogStartAutoTradeSession(ByVal nCustNum As Integer, ByVal sOSVersion As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String) As String

        Return moGaltaTo.LogStartAutoTradeSession(nCustNum, sProduct, sProductVersion, sComputerId, sUserEmail, sBroker, sProfile, sMethod)

    End Function

    Public Sub LogStopAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer)

        moGaltaTo.LogStopAutoTradeSession(sSessionId, nCustNum)

    End Sub

    Public Sub LogPingAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer)

        moGaltaTo.LogPingAutoTradeSession(sSessionId, nCustNum)

    End Sub

    Public Sub ResetAllAutoTradeSessions(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String)

        moGaltaTo.ResetAllAutoTradeSessions(nCustNum, sProduct, sComputerId)

    End Sub

    Public Sub LogAutoTradeError(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sSymbol As String, _
    ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String)

        Dim sVersion As String

        sVersion = Mid(goGlobals.REVISION.ToString(), 1, 1) & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"

        moGaltaTo.LogAutoTradeError(nCustNum, GetProductName(), sVersion, sBroker, sSymbol, sProfile, sMethod, sDescription, sDetails)

    End Sub

    Public Shared Sub LogAutoTradeError(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sSymbol As String, _
        ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String)

        Try

            Using oWebComm As New CWebComm()

                oWebComm.LogAutoTradeError(nCustNum, sBroker, sSymbol, goProfile.Name, sMethod, sDescription, sDetails)

            End Using

        Catch ex As Exception

            LogException(ex, False)
            Report(TL("Failed to comunicate with the auto-trade watchdog server."))

        End Try

    End Sub

    Public Function DowJonesAgreementSigned(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean,
                                            ByRef dCutoffDate As Date) As Boolean

        Return moGaltaTo.DowJonesAgreementSigned(nCustNum, sDalrizaId, bRT, dCutoffDate)

    End Function

    Public Function GetDowJonesSymbols(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date,
                                       ByRef dLastServerUpdated As Date, ByRef asSymbols() As String,
                                       ByRef nNumSymbols As Integer) As Boolean

        Return moGaltaTo.GetDowJonesSymbols(nCustNum, dLastClientUpdated, dLastServerUpdated, asSymbols, nNumSymbols)

    End Function

    Public Function CurrentClubMember(ByVal sUserId As String, ByVal sPassword As String) As Boolean

        Return moGaltaTo.CurrentClubMember(sUserId, sPassword, OT_SITE_KEY)

    End Function

    Public Function CreateNewCustomerRecord(ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String) As Integer

        Return moGaltaTo.CreateNewCustomerRecord(OT_SITE_KEY, sProduct, sUserId, sEmail)

    End Function

    Public Function GetProductVersion(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String,
                                      ByRef sBuildNumber As String, ByRef bSkipUpdateForUser As Boolean,
                                      ByRef bAutomaticUpdates As Boolean) As String

        Return moGaltaTo.GetProductVersion(OT_SITE_KEY, nCustNum, sProduct, sReleaseType, sBuildNumber, bSkipUpdateForUser, bAutomaticUpdates)

    End Function

    Public Function GetAppSetting(ByVal nCustNum As Integer, ByVal sApplication As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String

        Return moGaltaTo.GetAppSetting(OT_SITE_KEY, nCustNum, sApplication, sSection, sItem, sDefault)

    End Function

    Public Function GetNorverixStrategyVersions(ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByRef asVersions() As String, ByRef adVersionsDate() As Date, ByRef abVersionsOverwrite() As Boolean) As Integer

        Return moGaltaTo.GetNorverixStrategyVersions(OT_SITE_KEY, nCustNum, nClientVersion, asVersions, adVersionsDate, abVersionsOverwrite)

    End Function

    Public Function LogStartApp(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String) As String

        Return moGaltaTo.LogStartApp(OT_SITE_KEY, nCustNum, sProduct, sProductVersion, sClient)

    End Function

    Public Sub LogStopApp(ByVal sSessionId As String)

        moGaltaTo.LogStopApp(OT_SITE_KEY, sSessionId)

    End Sub

    Public Sub LogAppActivity(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String)

        moGaltaTo.LogAppActivity(OT_SITE_KEY, nCustNum, sProduct, sProductVersion, sActionId, sActionDesc)

    End Sub

    Public Sub SetLicenseKeyOwner(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String)

        moGaltaTo.SetLicenseKeyOwner(OT_SITE_KEY, nCustNum, sProduct, sLicenseKey)

    End Sub

    Public Function GetLicenseKeyOwner(ByVal sProduct As String, ByVal sLicenseKey As String) As Integer

        Return moGaltaTo.GetLicenseKeyOwner(OT_SITE_KEY, sProduct, sLicenseKey)

    End Function

#End Region

End Class
End Namespace
