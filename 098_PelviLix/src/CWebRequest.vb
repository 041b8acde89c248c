' Fetches a per-symbol web resource asynchronously with WebClient and reports the result through
' events. Initialize must run first to store the base URL and symbol; GetRSSNews or
' GetFundamentals then start a download tagged "N" or "F", and the completion handler branches on
' that tag. Fundamentals text is raised as received. News is parsed as RSS into five parallel
' arrays and rendered as an HTML table. Site icons are cached as files under the user's
' bitmaps\News folder and fetched one at a time, and each finished icon download re-renders the
' table and starts the next missing icon.
Imports CallaRo.modLocalize
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports System.Net

'*******************************************************************************
' CRequests Class.
'*******************************************************************************
<ComClass("ED052296-A6AA-444B-9829-B866F0834AF9", "582780C1-FC58-4BBC-AF1E-25488C804CD9")>
Public Class CWebRequest

    ''' <summary>
    ''' Raised with the full HTML fragment once after the RSS is parsed and again after each icon
    ''' download completes, so handlers must expect repeated updates for the same request.
    ''' </summary>
    Public Event NewsReceived(ByVal sNews As String)
    ''' <summary>
    ''' Raised with the raw response text of a request started by GetFundamentals; nothing is
    ''' parsed.
    ''' </summary>
    Public Event FundamentalsReceived(ByVal sFundamentals As String)

    '*******************************************************************************
    ' Web Request Class variables.
    '*******************************************************************************
    Private msSymbol As String
    ''' <summary>
    ''' The symbol text is appended directly to this value, so it must end where the symbol belongs
    ''' in the request URL.
    ''' </summary>
    Private msURL As String
    Private mnTimeout As Integer

    ''' <summary>
    ''' After a download completes exactly one of these two holds text: the response body or the
    ''' error message.
    ''' </summary>
    Private msResponse As String
    Private msConnectErrors As String

    ''' <summary>
    ''' Cleared when a request starts and set by the completion handler, including when the request
    ''' failed.
    ''' </summary>
    Private mbCompleted As Boolean

    ''' <summary>
    ''' Parallel arrays indexed by RSS item position; all five are resized together in the
    ''' completion handler, and CreateHTMLString relies on their lengths being equal.
    ''' </summary>
    Private masTitle() As String
    Private masLink() As String
    Private masHost() As String
    Private masDescription() As String
    Private madDate() As Date

    ''' <summary>
    ''' Declared WithEvents so the handlers below attach to each new WebClient assigned to these
    ''' fields.
    ''' </summary>
    Private WithEvents moWebClient As WebClient
    Private WithEvents moIconClient As WebClient

    '*******************************************************************************
    ' A creatable COM class must have a Public Sub New() with no parameters.
    '*******************************************************************************
    Public Sub New()
        MyBase.New()
    End Sub
    '*******************************************************************************
    ' Allow News key to be passed.
    '*******************************************************************************
    <CLSCompliant(False)>
    Public Sub Initialize(ByVal sURL As String, ByVal sSymbol As String)
        ' Only stores the target for later Get calls; nothing is downloaded here.
        msSymbol = sSymbol
        msURL = sURL
        mnTimeout = 60
    End Sub
    '*******************************************************************************
    ' See if get requests is completed.
    '*******************************************************************************
    Private Sub moWebClient_DownloadStringCompleted(sender As Object, e As DownloadStringCompletedEventArgs) Handles moWebClient.DownloadStringCompleted
        Dim nodeList As XmlNodeList
        Dim xmlDocument As New XmlDocument
        Dim nItems As Integer
        Dim sRSSKey As String = ""
        Dim sTitleKey As String = ""
        Dim sLinkKey As String = ""
        Dim itemNode As XmlNode
        Dim nIndex As Integer
        Dim moUri As Uri
        Dim moIconUri As Uri
        Dim bDownloadData As Boolean
        Dim sPath As String
        Dim sIconPath As String

        ' Any exception here, such as malformed XML or a link that is not a valid absolute URI,
        ' ends the handler silently, with the arrays possibly half filled and no event raised.
        Try
            ' Both branches set both fields, so no value from an earlier request survives.
            If (e.Error IsNot Nothing) Then
                msResponse = String.Empty
                msConnectErrors = e.Error.Message
            Else
                msResponse = e.Result
                msConnectErrors = String.Empty
            End If

            ' Set before the error check so that a failed request still counts as completed.
            mbCompleted = True

            If msConnectErrors <> String.Empty Then
                Exit Sub
            End If

            ' UserState is the token passed to DownloadStringAsync and tells which public method
            ' started this request.
            If e.UserState.ToString() = "F" Then
                RaiseEvent FundamentalsReceived(msResponse)
            ElseIf e.UserState.ToString() = "N" Then

                ' load the node 
                xmlDocument.LoadXml(msResponse)
                'yahoo
                nodeList = xmlDocument.SelectNodes("rss/channel/item")
                ' Falls back to a document whose root element is channel rather than rss.
                If nodeList.Count = 0 Then
                    nodeList = xmlDocument.SelectNodes("channel/item")
                End If
                nItems = nodeList.Count
                ' An empty feed leaves the arrays from the previous request in place and raises no
                ' event.
                If nItems = 0 Then Exit Sub
                ReDim masTitle(nItems - 1)
                ReDim masLink(nItems - 1)
                ReDim masHost(nItems - 1)
                ReDim masDescription(nItems - 1)
                ReDim madDate(nItems - 1)

                ' Each slot is reset first, so a missing title, link, description or date element
                ' leaves an empty default rather than a value from an earlier feed.
                For nIndex = 0 To nItems - 1
                    masTitle(nIndex) = ""
                    masLink(nIndex) = ""
                    masHost(nIndex) = ""
                    masDescription(nIndex) = ""
                    madDate(nIndex) = Nothing

                    'Get Title
                    itemNode = nodeList.Item(nIndex).SelectSingleNode("title")
                    If (Not itemNode Is Nothing) Then
                        masTitle(nIndex) = FixUTF8Encoding(itemNode.InnerText)
                    End If
                    'Get Link
                    itemNode = nodeList.Item(nIndex).SelectSingleNode("link")
                    If (Not itemNode Is Nothing) Then
                        masLink(nIndex) = FixUTF8Encoding(itemNode.InnerText)
                        'Get HOST
                        Dim asLink() As String = masLink(nIndex).Split("*"c)
                        If asLink.Length > 1 Then
                            moUri = New Uri(asLink(1))
                        Else
                            moUri = New Uri(masLink(nIndex))
                        End If
                        masHost(nIndex) = moUri.Host
                        ' Only the first item whose host has no cached icon starts a download
                        ' here; the remaining hosts are handled one by one by
                        ' moIconClient_DownloadFileCompleted.
                        If Not bDownloadData AndAlso DownloadNewsIcon(masHost(nIndex), sPath) Then
                            ' The icon URL always uses http, with the link's host and port,
                            ' whatever the link's own scheme is.
                            moIconUri = New Uri("http://" + moUri.Authority + "/favicon.ico")
                            bDownloadData = True
                            sIconPath = sPath
                        End If
                    End If

                    'Get Description
                    itemNode = nodeList.Item(nIndex).SelectSingleNode("description")
                    If (Not itemNode Is Nothing) Then
                        masDescription(nIndex) = FixUTF8Encoding(itemNode.InnerText)
                    End If

                    'Get Date
                    itemNode = nodeList.Item(nIndex).SelectSingleNode("pubDate")
                    If (Not itemNode Is Nothing) Then
                        ' Culture-aware parsing is tried first. The exact pattern handles dates
                        ' ending in a literal "UTC"; these parse with unspecified kind, and
                        ' ToLocalTime then treats them as UTC. If both attempts fail, the slot
                        ' holds Date.MinValue.
                        If Date.TryParse(itemNode.InnerText, madDate(nIndex)) Then
                            'Data is OK
                        ElseIf Date.TryParseExact(itemNode.InnerText,
                                                  "ddd, dd MMM yyyy HH:mm:ss UTC",
                                                  CultureInfo.InvariantCulture, DateTimeStyles.None, madDate(nIndex)) Then
                            'Ok
                            madDate(nIndex) = madDate(nIndex).ToLocalTime()
                        End If
                    End If
                Next
                ' The table is raised before any icon arrives, so the first render can show blank
                ' icon cells.
                CreateHTMLString()
                If bDownloadData Then
                    moIconClient = New System.Net.WebClient()
                    ' The target path is also passed as UserState, so the completion handler can
                    ' write a placeholder at that path if the download fails.
                    moIconClient.DownloadFileAsync(moIconUri, sIconPath, sIconPath)
                End If

            End If
        Catch ex As Exception
        End Try

    End Sub
    '*******************************************************************************
    ' Fix some MS UTF Code.
    '*******************************************************************************
    Private Function FixUTF8Encoding(ByVal sValue As String) As String
        ' Each entry of the first array is replaced by the entry at the same index of the second,
        ' in array order; the last entry is a prefix of the longer ones, so it must stay last or
        ' it would split them before they are matched.
        Dim asOldData() As String = {"â€œ", "â€˜", "â€™", "â€¦", "â€""", "â€""", "â€"}
        Dim asNewData() As String = {"""", "'", "'", "...", "-", "-", """"}
        Dim nLoop As Integer

        For nLoop = 0 To asOldData.Length - 1
            sValue = sValue.Replace(asOldData(nLoop), asNewData(nLoop))
        Next nLoop
        Return sValue
    End Function
    '*******************************************************************************
    Private Sub CreateHTMLString()
        Dim nIndex As Integer
        Dim sHTMLData As String
        Dim sPath As String
        sHTMLData = GetHeader()
        If masLink.Length < 1 Then Exit Sub
        sHTMLData += "<table>"
        For nIndex = 0 To masLink.Length - 1
            ' DownloadNewsIcon returns True when no icon file exists, and a zero-length file is
            ' the placeholder written after a failed download; either case gives an empty icon
            ' cell. OrElse also keeps FileInfo.Length from being read for a file that does not
            ' exist.
            If DownloadNewsIcon(masHost(nIndex), sPath) OrElse
               New FileInfo(sPath).Length = 0 Then
                sHTMLData += "<tr><td rowspan=2> </td>" +
                    " <td class='rsstitle'><a href='" + WebUtility.HtmlEncode(masLink(nIndex)) + "'><b>" + WebUtility.HtmlEncode(masTitle(nIndex)) + "</b></a></td>"
            Else
                sHTMLData += "<tr><td rowspan=2> <img src='" + WebUtility.HtmlEncode(sPath) + "' width='16' height='16' /></td>" +
                " <td class='rsstitle'><a href='" + WebUtility.HtmlEncode(masLink(nIndex)) + "'><b>" + WebUtility.HtmlEncode(masTitle(nIndex)) + "</b></a></td>"
            End If
            sHTMLData += "<td class='date'>" + GetRelativeDateValue(madDate(nIndex)) + "</td></tr>"
            sHTMLData += "<tr><td class='desc' colspan=2> " + WebUtility.HtmlEncode(masDescription(nIndex)) + "</td></tr>"
            sHTMLData += "<tr><td colspan=3><hr></td></tr>"
        Next
        ' The footer image row is added only when this file exists in the cache folder.
        sPath = modAppUtils.UserAppPath + "\bitmaps\News\PoweredbyYahoo.png"
        If File.Exists(sPath) Then
            sHTMLData += "<tr><td class='datae' colspan=2> <img src='" + sPath + "' width='128' height='16' /></td>"
        End If
        RaiseEvent NewsReceived(sHTMLData)
    End Sub
    '*******************************************************************************
    Private Function GetHeader() As String
        ' Holds only a style block; CreateHTMLString appends the table after it.
        Dim sHTMLData As String = String.Empty

        sHTMLData += "<style> "
        sHTMLData += ".rsstitle { text-align:left; vertical-align:middle; } "
        sHTMLData += ".date {text-align:right; vertical-align:middle;} "
        sHTMLData += ".desc {text-align:left; vertical-align:top;} "
        sHTMLData += "</style>"

        Return sHTMLData
    End Function
    '*******************************************************************************
    Private Function GetRelativeDateValue(ByVal dGMTDate As Date) As String
        ' Measures the time elapsed from the item's date, taken as local time, to now. Examples:
        ' 30 hours gives nDays 1 and "Yesterday"; 90 minutes gives nDays 0 and nHours 1 and falls
        ' to "More than an hour ago"; 3.5 days gives nDays 3, which is passed to TL.
        Dim oSpan As TimeSpan = Now.Subtract(dGMTDate.ToLocalTime())
        Dim nDays As Integer = Math.Floor(oSpan.TotalDays)
        Dim nHours As Integer = Math.Floor(oSpan.TotalHours)

        ' Items a week or older show the full local date and time; both of these branches produce
        ' the same text.
        If nDays >= 365 Then
            Return dGMTDate.ToLocalTime().ToString()
        ElseIf nDays >= 7 Then
            Return dGMTDate.ToLocalTime().ToString()
        ElseIf nDays > 1 Then
            Return TL("%1 days ago", nDays)
        ElseIf nDays = 1 Then
            Return "Yesterday"
        ElseIf nHours >= 2 Then
            Return TL("%1 hours ago", nHours)
        ElseIf oSpan.TotalMinutes >= 60 Then
            Return "More than an hour ago"
        ElseIf oSpan.TotalMinutes >= 5 Then
            ' Covers spans from 5 to under 60 minutes; CInt rounds, so 59.6 minutes shows as 60.
            Return TL("%1 minutes ago", CInt(oSpan.TotalMinutes))
        ElseIf oSpan.TotalMinutes >= 1 Then
            Return "A few minutes ago"
        Else
            ' Dates in the future also land here, because their span is negative.
            Return "Less than a minute ago"
        End If

    End Function
    '*******************************************************************************
    Private Function DownloadNewsIcon(ByVal sHost As String, ByRef sPath As String) As Boolean
        ' The cache folders are created on every call, so callers can always write to the returned
        ' path.
        If Directory.Exists(UserAppPath + "\bitmaps\") = False Then
            Directory.CreateDirectory(UserAppPath + "\bitmaps\")
        End If

        If Directory.Exists(UserAppPath + "\bitmaps\News\") = False Then
            Directory.CreateDirectory(UserAppPath + "\bitmaps\News\")
        End If

        ' The host name becomes the file name, for example host "site" gives
        ' bitmaps\News\site.ico; the result is True when that icon still has to be downloaded.
        sPath = modAppUtils.UserAppPath + "\bitmaps\News\" + sHost + ".ico"
        Return Not File.Exists(sPath)
    End Function
    '*******************************************************************************
    '   Get the News
    '*******************************************************************************
    <CLSCompliant(False)>
    Public Sub GetRSSNews()
        ' Without a prior Initialize the symbol is Nothing and no request starts.
        If msSymbol Is Nothing Then Exit Sub

        ' Example: "BRK.B" becomes "BRK-B" and "$SPX" becomes "^SPX" before being appended to the
        ' base URL.
        Dim sSymbolNews As String = msSymbol.Replace(".", "-")
        sSymbolNews = sSymbolNews.Replace("$", "^")

        Dim sURL As String = msURL + sSymbolNews

        Dim moURL As New Uri(sURL)

        ' Assigning a new client to the WithEvents field detaches the handler from the previous
        ' client, so a request still pending on it is no longer reported.
        moWebClient = New System.Net.WebClient()
        mbCompleted = False
        moWebClient.DownloadStringAsync(moURL, "N")

    End Sub
    '*******************************************************************************
    <CLSCompliant(False)>
    Public Sub GetFundamentals()
        If msSymbol Is Nothing Then Exit Sub


        ' The symbol is appended unchanged here, unlike in GetRSSNews.
        Dim sURL As String = msURL + msSymbol

        Dim moURL As New Uri(sURL)

        moWebClient = New System.Net.WebClient()
        mbCompleted = False
        moWebClient.DownloadStringAsync(moURL, "F")
    End Sub
    '*******************************************************************************
    Private Sub moIconClient_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles moIconClient.DownloadFileCompleted
        ' Errors here, such as a link that no longer parses as a URI, end the icon chain silently.
        Try
            ' Nothing to do if no feed has been parsed yet.
            If masLink Is Nothing Then Exit Sub
            ' A failed download leaves a zero-length placeholder, so DownloadNewsIcon then reports
            ' that host as cached; without it the loop below would pick the same host again and
            ' retry without end.
            If e.Error IsNot Nothing AndAlso Not File.Exists(CStr(e.UserState)) Then
                File.Create(CStr(e.UserState)).Close()
            End If

            Dim nLen As Integer
            nLen = masHost.Length
            If nLen = 0 Then Exit Sub
            Dim sIconPath As String
            Dim moIconURL As Uri
            Dim nIndex As Integer
            Dim bDownloadData As Boolean
            For nIndex = 0 To nLen - 1
                If masHost(nIndex).Length > 0 Then
                    ' Derives the host the same way as the string handler does, using the text
                    ' after "*" when present.
                    Dim moUri As New Uri(If(masLink(nIndex).Contains("*"), masLink(nIndex).Split("*"c)(1), masLink(nIndex)))
                    If DownloadNewsIcon(moUri.Host, sIconPath) Then
                        moIconURL = New Uri("http://" + moUri.Authority + "/favicon.ico")
                        bDownloadData = True
                        ' Stops at the first host that is still missing an icon, so only one icon
                        ' download runs at a time.
                        Exit For
                    End If
                End If
            Next
            ' Re-renders so that the icon just saved, or its placeholder, appears, which raises
            ' NewsReceived again.
            CreateHTMLString()
            If bDownloadData Then
                moIconClient = New System.Net.WebClient()
                moIconClient.DownloadFileAsync(moIconURL, sIconPath, sIconPath)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class

'*******************************************************************************
' End of file.
'*******************************************************************************
