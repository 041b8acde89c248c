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
        ' The user's folder (the import's settings), where nothing set it: the start's, as OpenProfile sets it
        If String.IsNullOrEmpty(PelviLix.modAppUtils.UserAppPath) Then PelviLix.modAppUtils.UserAppPath = Path.GetDirectoryName(GetType(CBarFileDPMgr).Assembly.Location)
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

    ''' <summary>
    ''' Reads a symbol's bars into a new data profile named after it, through the program's readers
    ''' (086): a bar file through the CSV import, or a symbol of a MetaStock folder (folder\Symbol)
    ''' through the MetaStock reader, or of the data library's database (OmniData\Symbol) through 082's
    ''' </summary>
    Public Function LoadBarFile(ByVal sFile As String) As CDP
        Dim sSymbol As String = Path.GetFileName(sFile)
        Dim oReader As ICyleZa = New CyleZa.CLSMetaStock
        Dim sPath As String = Path.GetDirectoryName(sFile)
        If File.Exists(sFile) Then
            sSymbol = Path.GetFileNameWithoutExtension(sFile)
            oReader = CSVImport(sFile)
            sPath = sFile
        ElseIf String.Equals(Path.GetFileName(sPath), "OmniData", StringComparison.OrdinalIgnoreCase) Then
            ' A symbol of the data library's local database (OmniData\Symbol, which its downloads fill): 082's reader of it
            oReader = New PrilaVik.CLSNSData
        ElseIf Not oReader.ValidPath(sPath) Then
            Throw New FileNotFoundException("Bar file not found: " & sFile)
        End If
        Dim adDate() As Date = {}, af()() As Single = Enumerable.Repeat(New Single() {}, 6).ToArray(), dLast As Date
        Dim nNumRec As Integer
        With TradePeriodMgr()
            nNumRec = oReader.LoadData(sSymbol, .DefaultCountry, .DefaultExchange, enuSymbolType.enuSymbolTypeStock, sPath, enuProfileMode.enuEOD, Integer.MaxValue, Now, enuPeriodicity.enuPeriodDaily, 1, adDate, af(0), af(1), af(2), af(3), af(4), af(5), dLast, dLast)
            TryCast(oReader, IDisposable)?.Dispose()
            If nNumRec = 0 AndAlso Not File.Exists(sFile) Then Throw New FileNotFoundException("No bars of " & sSymbol & " in " & sPath)
            Dim oDP As New CDP
            Dim oPeriod As PelviLix.CPeriod = BarPeriod(adDate.Take(nNumRec).ToList())
            ' The bars are history: the manager's market date is fixed at the last bar of the first
            ' bar file (the platform's fixed market date), so that its trade periods reach back over
            ' them (a 1-minute one about 16 months back from the market date)
            If Not .FixedMarketDate AndAlso nNumRec > 0 Then
                .MarketDate = adDate(nNumRec - 1)
                .FixedMarketDate = True
            End If
            ' The symbol's type as the symbols database holds it (a future of its Futures table), else a
            ' stock; its COT reports from its COT file beside the bars (Symbol.cot), and its seasonality
            ' grid from its grid file (Symbol.grd), where there is one
            Dim nType As enuSymbolType = enuSymbolType.enuSymbolTypeStock
            Using oSymbol As New PelviLix.CSymbol
                If oSymbol.FindSymbol(sSymbol) Then nType = oSymbol.SymType
            End Using
            Dim sCOT As String = Path.ChangeExtension(sFile, ".cot"), sGrid As String = Path.ChangeExtension(sFile, ".grd")
            oDP.Initialize(sSymbol, .DefaultCountry, .DefaultExchange, nType, 0.01, oPeriod, GetTradePeriod(sSymbol, .DefaultCountry, .DefaultExchange, oPeriod.Periodicity, oPeriod.Compression), Me, If(File.Exists(sCOT), New CCOTFile(sCOT, sSymbol, .DefaultExchange), Nothing), If(File.Exists(sGrid), New CGridFile(sGrid, sSymbol), Nothing), False)
            oDP.SetPriceArr(nNumRec, af(0), af(1), af(2), af(3), af(4), adDate, af(5))
            ' A symbol of the data library's database has its options data from the library, as the platform gave a profile's
            If TypeOf oReader Is PrilaVik.CLSNSData Then oDP.OptionData = PelviLix.modUtilityMain.goOptionsDataManager.LoadOptionable(sSymbol, .DefaultCountry, .DefaultExchange, enuSymbolType.enuSymbolTypeStock)
            Return PairLegs(oDP)
        End With
    End Function

    ''' <summary>
    ''' A pair (027's pair trader) is named by its two legs, &lt;Symbol1&gt;-&lt;Symbol2&gt;: its bars are its
    ''' own file's, and its legs (PairDP1, PairDP2), in its periodicity, are the two symbols' files
    ''' </summary>
    Private Function PairLegs(ByVal oDP As CDP) As CDP
        Dim asLeg() As String = oDP.Symbol.Split("-"c)
        If asLeg.Length <> 2 OrElse Not asLeg.All(Function(s) File.Exists(Path.Combine(msFolder, s & ".csv"))) Then Return oDP
        oDP.SetPairDP(GetDPEx(asLeg(0), oDP.Country, oDP.Exchange, oDP.SymbolType, Nothing, oDP.Periodicity, oDP.Compression, False), GetDPEx(asLeg(1), oDP.Country, oDP.Exchange, oDP.SymbolType, Nothing, oDP.Periodicity, oDP.Compression, False))
        oDP.SetSymbol(oDP.Symbol, oDP.Country, oDP.Exchange, enuSymbolType.PairTrader)
        Return oDP
    End Function

    ''' <summary>
    ''' The program's CSV import (CLSCSV) for a bar file, with the settings of its form (stored in the
    ''' user's OT.otd): a file without a header line gets the form's default header for as many fields
    ''' as it has, and no copy of it is exported. Its field separator is the one of the settings where
    ''' its lines hold it, else a comma or a bar, which the import is then set to. Its lines are checked
    ''' first, by that separator, for the import tells of a bad line in a message box (a user's), where
    ''' the start ends with an error.
    ''' </summary>
    Private Function CSVImport(ByVal sFile As String) As ICyleZa
        Dim nFields As Integer = 6
        Dim nLine As Integer = 0
        Dim asLines() As String = File.ReadAllLines(sFile)
        Dim sSeparator As String
        Using oIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath & "\OT.otd", "Ini")
            sSeparator = If({CStr(oIni.LoadData("FileImportAdvanced", "Separator", ",")), ",", "|"}.FirstOrDefault(Function(s) asLines.Any(Function(l) l.Contains(s))), ",")
        End Using
        For Each sLine As String In asLines
            nLine += 1
            If sLine.Trim() = "" Then Continue For
            Dim asField() As String = sLine.Split(sSeparator.ToCharArray())
            Dim dDate As Date
            If Not Date.TryParse(asField(0), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then
                If nLine = 1 Then Continue For ' header
                Throw New FormatException(String.Format("{0} line {1}: bad date '{2}'", sFile, nLine, asField(0)))
            End If
            If asField.Length < 6 Then Throw New FormatException(String.Format("{0} line {1}: expected Date,Open,High,Low,Close,Volume[,OpenInt]", sFile, nLine))
            Dim fValue As Single
            For n As Integer = 1 To asField.Length - 1
                If n > 6 OrElse Not Single.TryParse(asField(n), NumberStyles.Float, CultureInfo.InvariantCulture, fValue) Then
                    Throw New FormatException(String.Format("{0} line {1}: bad number '{2}'", sFile, nLine, asField(n)))
                End If
            Next
            nFields = asField.Length
        Next
        Using oIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath & "\OT.otd", "Ini")
            oIni.SaveData("FileImportAdvanced", "FileHeader", String.Join(sSeparator, {"Date", "Open", "High", "Low", "Close", "Volume", "OpenInt"}.Take(nFields)))
            oIni.SaveData("FileImportAdvanced", "Separator", sSeparator)
            oIni.SaveData("FileImport", "CombineFiles", False)
        End Using
        Dim oImport As New CyleZa.CLSCSV
        oImport.Initialize(TradePeriodMgr(), Me, False)
        Return oImport
    End Function

    ' The periodicity and compression of the bars, from the least spacing of their dates: minutes
    ' where bars are less than a day apart, else days, weeks or months
    Private Function BarPeriod(ByVal adDate As List(Of Date)) As PelviLix.CPeriod
        Dim fDays As Double = If(adDate.Count < 2, 1, Double.MaxValue)
        For n As Integer = 1 To adDate.Count - 1
            fDays = Math.Min(fDays, (adDate(n) - adDate(n - 1)).TotalDays)
        Next
        ' An hour is allowed for: the import brings the bars to the machine's time, where they draw an
        ' hour nearer as daylight saving begins
        Dim fHours As Double = Math.Round(fDays * 24) + 1
        If fHours < 24 Then Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodMinutes, CShort(Math.Max(1, Math.Round(fDays * 1440))))
        If fHours >= 28 * 24 Then Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodMonthly, 1)
        If fHours >= 7 * 24 Then Return New PelviLix.CPeriod(enuPeriodicity.enuPeriodWeekly, 1)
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
        If Not File.Exists(sFile) Then sFile = Path.Combine(msFolder, sSymbol)
        Try
            oDP = LoadBarFile(sFile)
        Catch ex As FileNotFoundException
            Return Nothing
        End Try
        If nPeriodicity <> oDP.Periodicity OrElse nCompression <> oDP.Compression Then
            oDP = CType(oDP.CreateChildDP(nPeriodicity, nCompression, nPeriodicity, nCompression, 0, False), CDP)
            oDP.Initialize(sSymbol, sCountry, sExchange, nSymbolType, 0.01, New PelviLix.CPeriod(nPeriodicity, nCompression), GetTradePeriod(sSymbol, sCountry, sExchange, nPeriodicity, nCompression), Me, Nothing, Nothing, False)
        End If
        tDPSymbol.sSymbol = sSymbol
        moCache(sKey) = oDP
        Return oDP
    End Function

    ' A new data profile of the symbol in the timeframe, with no bars: its caller fills it (082's scans)
    Public Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP Implements IOTDPMgr.CreateDP
        Dim oDP As New CDP
        oDP.Initialize(sSymbol, sCountry, sExchange, nSymbolType, 0.01, New PelviLix.CPeriod(oTimeframe.Periodicity, oTimeframe.Compression), GetTradePeriod(sSymbol, sCountry, sExchange, oTimeframe.Periodicity, oTimeframe.Compression), Me, Nothing, Nothing, False)
        Return oDP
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

    ' The symbol of the profile, as the program's symbol object (098's CSymbol) gives it
    Public Function GetSymbolObject(ByVal oDP As IOTDP) As LandeBex Implements IOTDPMgr.GetSymbolObject
        Dim oSymbol As LandeBex = New PelviLix.CSymbol
        oSymbol.Initialize(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, "")
        Return oSymbol
    End Function

    ''' <summary>
    ''' The `symbol` command: the symbol's record in the symbols database, through the program's symbol
    ''' object (098's CSymbol): added as the type (Stock, Future ...) where the database lacks it, and
    ''' its number fields set (a future's Margin and PFactor, its price factor); it prints them as a
    ''' new symbol object reads them back
    ''' </summary>
    Public Shared Sub Symbol(ByVal sSymbol As String, ByVal sType As String, ByVal asFields() As String, ByVal oOut As TextWriter)
        TradePeriodMgr()
        Dim nType As enuSymbolType = CType([Enum].Parse(GetType(enuSymbolType), sType, True), enuSymbolType)
        Using oSymbol As New PelviLix.CSymbol
            oSymbol.AddNew(sSymbol, sSymbol, nType, "", "")
            For Each sField As String In asFields
                CType(oSymbol, LandeBex).SetDouble(sField.Split("="c)(0), Double.Parse(sField.Split("="c)(1), CultureInfo.InvariantCulture))
            Next
        End Using
        Dim oRead As LandeBex = New PelviLix.CSymbol
        oRead.Initialize(sSymbol, "", "", nType, "")
        oOut.WriteLine("{0} {1} margin {2} price factor {3}", oRead.Symbol, PelviLix.CSymbol.ConvertSymbolTypeToString(oRead.SymbolType), oRead.Margin, oRead.PriceFactor)
        oRead.Dispose()
    End Sub

    Public Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IOTDPMgr.ResolveSymbol
        tSymbolResolved = tSymbolToResolve
        Return File.Exists(Path.Combine(msFolder, tSymbolToResolve.sSymbol & ".csv"))
    End Function

    Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTDPMgr.InList
        Return False
    End Function

    Public Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single() Implements IOTDPMgr.GetFundamentalsSingle
        ' The data library's fundamentals (082's OmniScans, from its local database), as the platform's data manager gave them
        Return PelviLix.modUtilityMain.goOmniScans?.GetFundamentalsSingle(sSymbol, sCountry, sExchange, nSymbolType, nFundamental, adDates, nNumRec)
    End Function

    Public Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date() Implements IOTDPMgr.GetFundamentalsDate
        Return PelviLix.modUtilityMain.goOmniScans?.GetFundamentalsDate(sSymbol, sCountry, sExchange, nSymbolType, nFundamental, adDates, nNumRec)
    End Function

    ''' <summary>
    ''' The `data` command: a reader of the program (086's ICyleZa classes) on a folder, a list or a file
    '''   data Reader                                its lists
    '''   data Reader path                           the symbols of a folder (or list)
    '''   data Reader path Symbol                    the symbol's bars
    '''   data Reader path Symbol save bars.csv      saves the bars of a bar file as the symbol's
    '''   data Reader path Symbol delete             deletes the symbol
    ''' A symbol is an end-of-day stock of the bar files' exchange (US / BARS).
    ''' </summary>
    Public Shared Sub Data(ByVal asArgs() As String, ByVal oOut As TextWriter)
        Dim oType As Type = GetType(CyleZa.CLSCSV).Assembly.GetType(asArgs(0), False, True)
        If oType Is Nothing OrElse Not GetType(ICyleZa).IsAssignableFrom(oType) Then Throw New ArgumentException("unknown reader '" & asArgs(0) & "'")
        Dim oReader As ICyleZa = CType(Activator.CreateInstance(oType), ICyleZa)
        Dim oMgr As New CBarFileDPMgr(Directory.GetCurrentDirectory())
        Dim n As Integer, nFields As Short, asText() As String = Nothing, anType() As enuFieldType = Nothing, avInfo(,) As Object = Nothing
        Dim ad() As Date = Nothing, af(5)() As Single, dLast As Date, dRequested As Date
        Select Case asArgs.Length
            Case 1
                oReader.GetLists(enuSymbolType.cALLTYPES, n, asText)
                For i As Integer = 0 To n - 1
                    oOut.WriteLine(asText(i))
                Next
            Case 2
                oReader.GetSymbols(asArgs(1), n, nFields, asText, anType, avInfo)
                For i As Integer = 0 To n - 1
                    oOut.WriteLine(String.Join(" ", Enumerable.Range(0, nFields).Select(Function(j) If(TypeOf avInfo(i, j) Is Date, CDate(avInfo(i, j)).ToString("yyyy-MM-dd"), CStr(avInfo(i, j))))))
                Next
            Case 3
                n = oReader.LoadData(asArgs(2), "US", "BARS", enuSymbolType.enuSymbolTypeStock, asArgs(1), enuProfileMode.enuEOD, 0, Now, enuPeriodicity.enuPeriodDaily, 1, ad, af(0), af(1), af(2), af(3), af(4), af(5), dLast, dRequested)
                PrintBars(n, ad, af, oOut)
            Case Else
                If String.Equals(asArgs(3), "delete", StringComparison.OrdinalIgnoreCase) Then
                    oReader.DeleteSymbol(asArgs(2), "US", "BARS", enuSymbolType.enuSymbolTypeStock, asArgs(1), enuProfileMode.enuEOD, enuPeriodicity.enuPeriodDaily, 1, True)
                    oOut.WriteLine("deleted")
                ElseIf String.Equals(asArgs(3), "save", StringComparison.OrdinalIgnoreCase) AndAlso asArgs.Length > 4 Then
                    Dim oDP As CDP = oMgr.LoadBarFile(asArgs(4))
                    ReDim ad(oDP.NumRec - 1)
                    af = Enumerable.Range(0, 6).Select(Function(j) New Single(oDP.NumRec - 1) {}).ToArray()
                    For i As Integer = 0 To oDP.NumRec - 1
                        ad(i) = oDP.Date(i) : af(0)(i) = oDP.Open(i) : af(1)(i) = oDP.High(i) : af(2)(i) = oDP.Low(i) : af(3)(i) = oDP.Close(i) : af(4)(i) = oDP.Volume(i) : af(5)(i) = oDP.OpenInt(i)
                    Next
                    ' Every bar kept (the start has no chart whose size would limit them)
                    n = oReader.SaveData(asArgs(2), "US", "BARS", enuSymbolType.enuSymbolTypeStock, asArgs(2), asArgs(1), enuProfileMode.enuEOD, enuPeriodicity.enuPeriodDaily, 1, False, oDP.NumRec, ad, af(0), af(1), af(2), af(3), af(4), af(5), Integer.MaxValue, Now)
                    oOut.WriteLine("{0} bars saved", n)
                Else
                    Throw New ArgumentException("usage: data Reader [path [Symbol [save bars.csv | delete]]]")
                End If
        End Select
    End Sub

    Private Shared Sub PrintBars(ByVal nNumRec As Integer, ByVal adDate() As Date, ByVal af()() As Single, ByVal oOut As TextWriter)
        For i As Integer = 0 To nNumRec - 1
            oOut.WriteLine("{0:yyyy-MM-dd HH:mm} {1} {2} {3} {4} {5} {6}", adDate(i), af(0)(i), af(1)(i), af(2)(i), af(3)(i), af(4)(i), af(5)(i))
        Next
    End Sub

    ''' <summary>
    ''' The CSV import as the program runs it: its form (and from there its advanced settings) names the
    ''' symbol, the file or folder and how to read them; the bars it imports are printed as the data
    ''' command prints them
    ''' </summary>
    Public Shared Sub Import(ByVal oOut As TextWriter)
        Using oImport As New CyleZa.CLSCSV
            If Not oImport.Initialize(TradePeriodMgr(), New CBarFileDPMgr(Directory.GetCurrentDirectory()), True) Then Return
            Dim ad() As Date = Nothing, af(5)() As Single, dLast As Date
            Dim n As Integer = CType(oImport, ICyleZa).LoadData("", "", "", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuEOD, 0, Now, enuPeriodicity.enuPeriodDaily, 1, ad, af(0), af(1), af(2), af(3), af(4), af(5), dLast, dLast)
            PrintBars(n, ad, af, oOut)
        End Using
    End Sub

End Class

''' <summary>
''' The COT reports of a symbol, made by the data manager from its COT file beside its bar file
''' (Symbol.cot): a report a line, oldest first, its date and the six figures:
''' Date,CommercialLong,CommercialShort,NonCommercialLong,NonCommercialShort,UnreportableLong,UnreportableShort
''' </summary>
Friend Class CCOTFile
    Inherits CCOTCommodityDataBase

    Private ReadOnly madDate() As Date
    Private ReadOnly mafFigure()() As Single

    Public Sub New(ByVal sFile As String, ByVal sSymbol As String, ByVal sExchange As String)
        Dim aasField()() As String = File.ReadAllLines(sFile).Where(Function(s) s.Trim() <> "").Select(Function(s) s.Split(","c)).ToArray()
        ' A first line that is not a date is a header, as the bar files' check takes it
        If aasField.Length > 0 AndAlso Not Date.TryParse(aasField(0)(0), CultureInfo.InvariantCulture, DateTimeStyles.None, Nothing) Then aasField = aasField.Skip(1).ToArray()
        madDate = aasField.Select(Function(a) Date.Parse(a(0), CultureInfo.InvariantCulture)).ToArray()
        mafFigure = aasField.Select(Function(a) a.Skip(1).Select(Function(f) Single.Parse(f, CultureInfo.InvariantCulture)).ToArray()).ToArray()
        Commodity = sSymbol
        Exchange = sExchange
        Description = sSymbol
    End Sub

    Public Overrides ReadOnly Property Commodity As String
    Public Overrides ReadOnly Property Exchange As String
    Public Overrides ReadOnly Property Description As String

    Public Overrides ReadOnly Property NumRecs As Integer
        Get
            Return madDate.Length
        End Get
    End Property

    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return madDate(nRec)
        End Get
    End Property

    Public Overrides ReadOnly Property CommercialLong(ByVal nRec As Integer) As Single
        Get
            Return mafFigure(nRec)(0)
        End Get
    End Property

    Public Overrides ReadOnly Property CommercialShort(ByVal nRec As Integer) As Single
        Get
            Return mafFigure(nRec)(1)
        End Get
    End Property

    Public Overrides ReadOnly Property NonCommercialLong(ByVal nRec As Integer) As Single
        Get
            Return mafFigure(nRec)(2)
        End Get
    End Property

    Public Overrides ReadOnly Property NonCommercialShort(ByVal nRec As Integer) As Single
        Get
            Return mafFigure(nRec)(3)
        End Get
    End Property

    Public Overrides ReadOnly Property UnreportableLong(ByVal nRec As Integer) As Single
        Get
            Return mafFigure(nRec)(4)
        End Get
    End Property

    Public Overrides ReadOnly Property UnreportableShort(ByVal nRec As Integer) As Single
        Get
            Return mafFigure(nRec)(5)
        End Get
    End Property

End Class

''' <summary>
''' The seasonality grid of a symbol, made by the data manager from its grid file beside its bar file
''' (Symbol.grd): a value a line, the first for the year's first day, the last for its last day
''' </summary>
Friend Class CGridFile
    Inherits CSeasonalityBase

    Private ReadOnly mafValue() As Single

    Public Sub New(ByVal sFile As String, ByVal sSymbol As String)
        mafValue = File.ReadAllLines(sFile).Where(Function(s) s.Trim() <> "").Select(Function(s) Single.Parse(s, CultureInfo.InvariantCulture)).ToArray()
        Commodity = sSymbol
    End Sub

    Public Overrides ReadOnly Property Commodity As String

    Public Overrides ReadOnly Property Data As Single()
        Get
            Return mafValue
        End Get
    End Property

    Public Overrides ReadOnly Property NumRecs As Integer
        Get
            Return mafValue.Length
        End Get
    End Property

End Class
