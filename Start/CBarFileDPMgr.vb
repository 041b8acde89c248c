Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports CallaRo

''' <summary>
''' The data-profile manager of the start: a symbol's bars are the file &lt;Symbol&gt;.csv in the
''' folder of the bar file given to `run` (Date,Open,High,Low,Close,Volume[,OpenInt], one bar a
''' line, oldest first, an optional header line). Another periodicity is made from those bars. The
''' bars are days of the default exchange of the program's trade-period manager (033), which hands
''' out their trade periods.
''' </summary>
Public Class CBarFileDPMgr
    Implements IOTDPMgr

    Private ReadOnly msFolder As String
    Private ReadOnly moCache As New Dictionary(Of String, CDP)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal sFolder As String)
        msFolder = sFolder
        TradePeriodMgr()
    End Sub

    ''' <summary>
    ''' The program's trade-period manager (033's CTradePeriodMgr, PelviLix.goTradePeriodMgr), made
    ''' once on the exchange database in the Database folder beside the start, with its settings in
    ''' the profile's; its default exchange, US / BARS, is the exchange of the bar files.
    ''' </summary>
    Public Shared Function TradePeriodMgr() As PelviLix.ITradePeriodMgr
        If PelviLix.modUtilityMain.goTradePeriodMgr Is Nothing Then
            Dim sExchanges As String = Path.Combine(Path.GetDirectoryName(GetType(CBarFileDPMgr).Assembly.Location), "Database", "ExchangeInfo.otd")
            Dim oMgr As New TalleVan.CTradePeriodMgr With {.DefaultCountry = "US", .DefaultExchange = "BARS"}
            If PelviLix.modUtilityMain.goProfileIni Is Nothing Then oMgr.InitializeADO(sExchanges) Else oMgr.InitializeADO(PelviLix.modUtilityMain.goProfileIni.DatabasePath, sExchanges)
            PelviLix.modUtilityMain.goTradePeriodMgr = oMgr
        End If
        Return PelviLix.modUtilityMain.goTradePeriodMgr
    End Function

    ''' <summary>Reads a bar file into a new daily data profile named after the file</summary>
    Public Function LoadBarFile(ByVal sFile As String) As CDP
        If Not File.Exists(sFile) Then Throw New FileNotFoundException("Bar file not found: " & sFile)
        Dim afOpen As New List(Of Single), afHigh As New List(Of Single), afLow As New List(Of Single)
        Dim afClose As New List(Of Single), afVolume As New List(Of Single), afOpenInt As New List(Of Single)
        Dim adDate As New List(Of Date)
        Dim nLine As Integer = 0
        For Each sLine As String In File.ReadAllLines(sFile)
            nLine += 1
            If sLine.Trim() = "" Then Continue For
            Dim asField() As String = sLine.Split(","c)
            Dim dDate As Date
            If Not Date.TryParse(asField(0), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then
                If nLine = 1 Then Continue For ' header
                Throw New FormatException(String.Format("{0} line {1}: bad date '{2}'", sFile, nLine, asField(0)))
            End If
            If asField.Length < 6 Then Throw New FormatException(String.Format("{0} line {1}: expected Date,Open,High,Low,Close,Volume[,OpenInt]", sFile, nLine))
            Dim afValue(6) As Single
            For n As Integer = 1 To asField.Length - 1
                If n > 6 OrElse Not Single.TryParse(asField(n), NumberStyles.Float, CultureInfo.InvariantCulture, afValue(n)) Then
                    Throw New FormatException(String.Format("{0} line {1}: bad number '{2}'", sFile, nLine, asField(n)))
                End If
            Next
            adDate.Add(dDate) : afOpen.Add(afValue(1)) : afHigh.Add(afValue(2)) : afLow.Add(afValue(3))
            afClose.Add(afValue(4)) : afVolume.Add(afValue(5)) : afOpenInt.Add(afValue(6))
        Next
        Dim oDP As New CDP
        Dim oPeriod As PelviLix.CPeriod = BarPeriod(adDate)
        Dim sSymbol As String = Path.GetFileNameWithoutExtension(sFile)
        With TradePeriodMgr()
            ' The bars are history: the manager's market date is fixed at the last bar of the first
            ' bar file (the platform's fixed market date), so that its trade periods reach back over
            ' them (a 1-minute one about 16 months back from the market date)
            If Not .FixedMarketDate AndAlso adDate.Count > 0 Then
                .MarketDate = adDate(adDate.Count - 1)
                .FixedMarketDate = True
            End If
            oDP.Initialize(sSymbol, .DefaultCountry, .DefaultExchange, enuSymbolType.enuSymbolTypeStock, 0.01, oPeriod, GetTradePeriod(sSymbol, .DefaultCountry, .DefaultExchange, oPeriod.Periodicity, oPeriod.Compression), Me, Nothing, Nothing, False)
        End With
        oDP.SetPriceArr(adDate.Count, afOpen.ToArray(), afHigh.ToArray(), afLow.ToArray(), afClose.ToArray(), afVolume.ToArray(), adDate.ToArray(), afOpenInt.ToArray())
        Return oDP
    End Function

    ' The periodicity and compression of the bars, from the least spacing of their dates: minutes
    ' where bars are less than a day apart, else days, weeks or months
    Private Function BarPeriod(ByVal adDate As List(Of Date)) As PelviLix.CPeriod
        Dim fDays As Double = If(adDate.Count < 2, 1, Double.MaxValue)
        For n As Integer = 1 To adDate.Count - 1
            fDays = Math.Min(fDays, (adDate(n) - adDate(n - 1)).TotalDays)
        Next
        If fDays < 1 Then Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodMinutes, CShort(Math.Max(1, Math.Round(fDays * 1440))))
        If fDays >= 28 Then Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodMonthly, 1)
        If fDays >= 7 Then Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodWeekly, 1)
        Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodDaily, 1)
    End Function

    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP Implements IOTDPMgr.GetDPEx
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, False)
    End Function

    ' The symbol's bars in the given periodicity; Nothing when there is no file for it
    Public Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDPMgr.GetDPExEx
        Dim sKey As String = sSymbol & "|" & nPeriodicity & "|" & nCompression
        Dim oDP As CDP = Nothing
        If moCache.TryGetValue(sKey, oDP) Then Return oDP
        Dim sFile As String = Path.Combine(msFolder, sSymbol & ".csv")
        If Not File.Exists(sFile) Then Return Nothing
        oDP = LoadBarFile(sFile)
        If nPeriodicity <> oDP.Periodicity OrElse nCompression <> oDP.Compression Then
            oDP = CType(oDP.CreateChildDP(nPeriodicity, nCompression, nPeriodicity, nCompression, 0, False), CDP)
            oDP.Initialize(sSymbol, sCountry, sExchange, nSymbolType, 0.01, New PelviLix.CPeriod(nPeriodicity, nCompression), GetTradePeriod(sSymbol, sCountry, sExchange, nPeriodicity, nCompression), Me, Nothing, Nothing, False)
        End If
        tDPSymbol.sSymbol = sSymbol
        moCache(sKey) = oDP
        Return oDP
    End Function

    Public Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP Implements IOTDPMgr.CreateDP
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, Nothing, oTimeframe.Periodicity, oTimeframe.Compression, False)
    End Function

    ' The bar files name no index, sector or group: every confirming symbol is the symbol itself
    Public Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) Implements IOTDPMgr.GetConfirmingSymbolOT
        sSymbol = sDPSymbol
        sCountry = sDPCountry
        sExchange = sDPExchange
        nSymbolType = nDPSymbolType
    End Sub

    Public Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP Implements IOTDPMgr.GetDataReference
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP)
    End Function

    Public Sub FreeDataReference(ByVal oRTData As IOTRTData) Implements IOTDPMgr.FreeDataReference
    End Sub

    Public Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTDPMgr.GetTradePeriod
        ' In the machine's time, as the program asks for a symbol's trade periods
        Return TradePeriodMgr().GetReference(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, enuNSTimeZone.cnsTZSystemTime, Nothing)
    End Function

    Public Function GetSymbolObject(ByVal oDP As IOTDP) As LandeBex Implements IOTDPMgr.GetSymbolObject
        Return Nothing
    End Function

    Public Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IOTDPMgr.ResolveSymbol
        tSymbolResolved = tSymbolToResolve
        Return File.Exists(Path.Combine(msFolder, tSymbolToResolve.sSymbol & ".csv"))
    End Function

    Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTDPMgr.InList
        Return False
    End Function

    Public Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single() Implements IOTDPMgr.GetFundamentalsSingle
        Return Nothing
    End Function

    Public Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date() Implements IOTDPMgr.GetFundamentalsDate
        Return Nothing
    End Function

End Class
