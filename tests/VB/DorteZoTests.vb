Imports System.IO
Imports CallaRo
Imports DorteZo
Imports PelviLix
Imports Xunit

' 006_DorteZo: vendor-symbol translation over a vendors database that the test makes through OleDb
' (098's CADOConnection on the Jet OLE DB stand-in), called as 082 and 086 call it.
Public Class DorteZoTests

    Private Shared ReadOnly masSchema() As String = {
        "CREATE TABLE [VendorsList] ([VendorID] LONG NOT NULL, [VendorName] TEXT(50), PRIMARY KEY ([VendorID]))",
        "INSERT INTO [VendorsList] VALUES (1, 'DTN')", "INSERT INTO [VendorsList] VALUES (4, 'IQFeed')", "INSERT INTO [VendorsList] VALUES (15, 'Xenith')",
        "CREATE TABLE [VendorFormat] ([Index] LONG NOT NULL, [FutureFormat] TEXT(50), [ContFormat] TEXT(50), [ForexFormat] TEXT(50), [CurrencySeparator] TEXT(5), " &
            "[ContributorSeparator] TEXT(5), [SpotIndicator] TEXT(10), [DefaultContributor] TEXT(20), [DefaultRefCurrency] TEXT(3), [ClassFormat] TEXT(20), [OptionFormat] TEXT(100), PRIMARY KEY ([Index]))",
        "INSERT INTO [VendorFormat] VALUES (1, '[@],[B],[M],[Y2]', '@%B%#', '%B%S%C', '', '.', '', 'FXCM', 'USD', '%B/%C', '')",
        "INSERT INTO [VendorFormat] VALUES (4, '[B],[MN],[Y4]', '%B%-C', '%C%B%F', '', '', '', 'B', 'USD', '%B.%C', '{0} {1:yyMMdd}{5}{6:0.00}')",
        "INSERT INTO [VendorFormat] VALUES (15, '[B],[M],[Y1]', '%B%c1', '%B=%C', '', '', '', '', 'USD', '%B%c', '')",
        "CREATE TABLE [SymbolTranslation] ([GalvevanSymbol] TEXT(50), [VendorIndex] LONG, [SymbolType] LONG, [VendorSymbol] TEXT(50))",
        "INSERT INTO [SymbolTranslation] VALUES ('ES', 1, 6, 'EP')", "INSERT INTO [SymbolTranslation] VALUES ('SP', 4, 6, 'SPX')",
        "CREATE TABLE [Indexes] ([OTSymbol] TEXT(20) NOT NULL, [DTN] TEXT(20), [IQFeed] TEXT(20), [Xenith] TEXT(20), PRIMARY KEY ([OTSymbol]))",
        "INSERT INTO [Indexes] VALUES ('$SPX', 'SPX.XO', 'SPX.XO', '.SPX')",
        "CREATE TABLE [CountrySpecificSymbols] ([VendorID] LONG, [CountryCode] TEXT(2), [Exchange] TEXT(20), [SymbolType] LONG, [Prefix] TEXT(10), [Suffix] TEXT(10), [Replacement] TEXT(20))",
        "INSERT INTO [CountrySpecificSymbols] VALUES (15, 'GB', '*', 1, '', '.L', '')", "INSERT INTO [CountrySpecificSymbols] VALUES (1, 'CA', 'TSX', 1, '', '.CA', '/|.')",
        "CREATE TABLE [ForexContributors] ([Code] TEXT(20), [Description] TEXT(100))",
        "INSERT INTO [ForexContributors] VALUES ('FXCM', 'FXCM')", "INSERT INTO [ForexContributors] VALUES ('B', 'Barclays')"}

    Private Shared msDatabase As String

    ' A new vendors database (an empty file, then the tables and rows through OleDb)
    Private Shared Function MakeDatabase() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "DorteZoTests" & Guid.NewGuid().ToString("N") & ".otd")
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sPath, "")
        oDB.Close()
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            For Each sSQL As String In masSchema
                oConn.ExecuteNonQuery(sSQL)
            Next
            oConn.Close()
        End Using
        Return sPath
    End Function

    ' The translation object as 082 gets it, on the test's database (one for all the tests that only read)
    Private Shared Function Vendors(Optional ByVal sPath As String = Nothing) As CVendorsUtils
        If sPath Is Nothing Then
            If msDatabase Is Nothing Then msDatabase = MakeDatabase()
            sPath = msDatabase
        End If
        Dim oVendors As CVendorsUtils = CVendorsUtils.GetInstance()
        oVendors.InitDatabase(sPath)
        Return oVendors
    End Function

    <Fact>
    Public Sub FuturesTakeTheVendorsBaseAndFormat()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            ' ES is EP at DTN; the one-digit year of this decade becomes two or four digits
            Dim sYear As String = CStr(Now.Year Mod 10)
            Assert.Equal("@EPZ" & (Now.Year Mod 100).ToString("00"), oVendors.VendorSymbol(1, "", "ESZ" & sYear, "US", "CME", enuSymbolType.enuFuture))
            Assert.Equal("SPX03" & Now.Year, oVendors.VendorSymbol(-1, "IQFeed", "SPH" & sYear, "US", "CME", enuSymbolType.enuFuture))
            ' A continuous future (..) takes the text around %B%; a vendor with no row keeps the symbol
            Assert.Equal("@EP#", oVendors.VendorSymbol(1, "", "ES..", "US", "CME", enuSymbolType.enuFuture))
            Assert.Equal("ESZ5", oVendors.VendorSymbol(9, "", "ESZ5", "US", "CME", enuSymbolType.enuFuture))
            ' Back: month and year read by the format, the base through the translation table
            Assert.Equal("ESZ5", oVendors.NirvSymbol(1, "", "@EPZ25", "US", "CME", enuSymbolType.enuFuture))
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ForexTakesTheVendorsContributorAndCurrencyRules()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            ' The default contributor is filled in after the separator
            Assert.Equal("EURUSD.FXCM", oVendors.VendorSymbol(1, "", "EURUSD", "", "", enuSymbolType.enuForex))
            Assert.Equal("GBPUSD.B", oVendors.VendorSymbol(1, "DTN", "GBPUSD@B", "", "", enuSymbolType.enuForex))
            ' IQFeed: contributor B goes in front; Xenith drops USD; one currency is quoted against the default
            Assert.Equal("BEURUSD", oVendors.VendorSymbol(4, "", "EURUSD", "", "", enuSymbolType.enuForex))
            Assert.Equal("JPY=", oVendors.VendorSymbol(15, "", "USDJPY", "", "", enuSymbolType.enuForex))
            Assert.Equal("JPY=", oVendors.VendorSymbol(15, "", "JPY", "", "", enuSymbolType.enuForex))
            ' Back: the vendor's default contributor is dropped
            Assert.Equal("GBPUSD", oVendors.NirvSymbol(1, "", "GBPUSD.FXCM", "", "", enuSymbolType.enuForex))
            Assert.Equal("EURUSD", oVendors.NirvSymbol(4, "", "BEURUSD", "", "", enuSymbolType.enuForex))
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub EquitiesTakeTheClassFormatAndCountryRules()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            Assert.Equal("BRK/A", oVendors.VendorSymbol(1, "", "BRK.A", "US", "NYSE", enuSymbolType.enuEqty))
            ' Canada at DTN: suffix .CA, then the replacement / by .
            Assert.Equal("RY.A.CA", oVendors.VendorSymbol(1, "", "RY.A", "CA", "TSX", enuSymbolType.enuEqty))
            ' A London exchange is looked up as GB, whatever the country given
            Assert.Equal("VOD.L", oVendors.VendorSymbol(15, "", "VOD", "US", "London", enuSymbolType.enuEqty))
            Assert.Equal("VOD", oVendors.VendorSymbol(15, "", "VOD", "US", "NYSE", enuSymbolType.enuEqty))
            Assert.Equal("BRK.A", oVendors.NirvSymbol(1, "", "BRK/A", "US", "NYSE", enuSymbolType.enuEqty))
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub IndexesAreLookedUpByVendor()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            Assert.Equal("SPX.XO", oVendors.VendorSymbol(1, "", "$SPX", "US", "", enuSymbolType.enuIndex))
            ' Not in the table: the symbol, or for Xenith the symbol after a dot
            Assert.Equal("$NDX", oVendors.VendorSymbol(1, "", "$NDX", "US", "", enuSymbolType.enuIndex))
            Assert.Equal(".NDX", oVendors.VendorSymbol(15, "", "$NDX", "US", "", enuSymbolType.enuIndex))
            Assert.Equal("$SPX", oVendors.NirvSymbol(15, "", ".SPX", "US", "", enuSymbolType.enuIndex))
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsTakeTheVendorsFormatOrTheBuiltInOnes()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            Const OSI As String = "IBM   270115C00125000"
            Assert.Equal("IBM 270115C125.00", oVendors.VendorSymbol(4, "", OSI, "US", "", enuSymbolType.enuOption))
            Assert.Equal(OSI, oVendors.VendorSymbol(1, "", OSI, "US", "", enuSymbolType.enuOption))
            Assert.Equal("/IBMA152712500.U", oVendors.VendorSymbol(15, "", OSI, "US", "", enuSymbolType.enuOption))
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ForexSymbolIsParsedIntoItsParts()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            Dim sFirst As String = Nothing, sSecond As String = Nothing, sContributor As String = Nothing, sSpot As String = Nothing
            Assert.True(oVendors.ParseForexSymbol("EURUSD@FXCM 1M", sFirst, sSecond, sContributor, sSpot))
            Assert.Equal({"EUR", "USD", "FXCM", "1M"}, {sFirst, sSecond, sContributor, sSpot})
            Assert.True(oVendors.ParseForexSymbol("JPY", sFirst, sSecond, sContributor, sSpot))
            Assert.Equal({"JPY", "", "", ""}, {sFirst, sSecond, sContributor, sSpot})
            Assert.False(oVendors.ParseForexSymbol("EU", sFirst, sSecond, sContributor, sSpot))
            Assert.False(oVendors.ParseForexSymbol("EURU2D", sFirst, sSecond, sContributor, sSpot))
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ListsComeFromTheirTables()
        Dim oVendors As CVendorsUtils = Vendors()
        Try
            Dim asCode() As String = Nothing, asDescription() As String = Nothing
            Assert.Equal(2, oVendors.GetForexContributors(asCode, asDescription))
            Assert.Equal({"FXCM", "B"}, asCode.Take(2).ToArray())
            Assert.Equal("Barclays", asDescription(1))
            Dim colSuffixes As Dictionary(Of String, Dictionary(Of String, String)) = Nothing
            Assert.True(oVendors.GetExchangeSuffixes(1, colSuffixes))
            Assert.Equal(".CA", colSuffixes("ca")("TSX"))
            Dim sName As String = "", nID As Integer = 15
            oVendors.GetVendorIDAndName(True, sName, nID)
            Assert.Equal("Xenith", sName)
            ' The vendor's symbols for an internal one: the part before _ of each
            Dim asSymbols() As String = Nothing
            Assert.True(oVendors.GetDalrizaSymbolFromTranslation(4, "SPX", enuSymbolType.enuFuture, asSymbols))
            Assert.Equal({"SP"}, asSymbols)
            Assert.False(oVendors.GetDalrizaSymbolFromTranslation(4, "NQ", enuSymbolType.enuFuture, asSymbols))
            Assert.Null(asSymbols)
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AddedTranslationIsSeenAfterTheTableIsReopened()
        Dim oVendors As CVendorsUtils = Vendors(MakeDatabase())
        Try
            Assert.True(oVendors.InsertRecordsIntoSymbolsTranslation("INSERT INTO SymbolTranslation VALUES ('NQ', 1, 6, 'ENQ')"))
            Assert.Equal("@NQ#", oVendors.VendorSymbol(1, "", "NQ..", "US", "CME", enuSymbolType.enuFuture))
            Assert.True(oVendors.ReOpenSymbolTranslationTable())
            Assert.Equal("@ENQ#", oVendors.VendorSymbol(1, "", "NQ..", "US", "CME", enuSymbolType.enuFuture))
            ' Vendor 14 drops a leading slash only; once released, the lookup opens the database again
            Assert.True(oVendors.InsertRecordsIntoSymbolsTranslation("INSERT INTO SymbolTranslation VALUES ('BRK.A', 14, 1, 'BRK/A')"))
            oVendors.ReOpenSymbolTranslationTable()
            oVendors.Dispose()
            Dim asSymbols() As String = Nothing
            Assert.True(oVendors.GetDalrizaSymbolFromTranslation(14, "BRK/A", enuSymbolType.enuEqty, asSymbols))
            Assert.Equal({"BRK.A"}, asSymbols)
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTheDatabaseSymbolsStayAsTheyAre()
        Dim oVendors As CVendorsUtils = CVendorsUtils.GetInstance()
        Try
            Assert.Equal("ESZ5", oVendors.VendorSymbol(1, "", "ESZ5", "US", "CME", enuSymbolType.enuFuture))
            Assert.True(oVendors.IsVendorDBEmpty())
            ' A missing file, with no default database in the user's folder either
            Dim sUserAppPath As String = modAppUtils.UserAppPath
            modAppUtils.UserAppPath = Path.GetTempPath().TrimEnd("/"c)
            Assert.Throws(Of ApplicationException)(Sub() oVendors.InitDatabase(Path.Combine(Path.GetTempPath(), "NoVendors.otd")))
            modAppUtils.UserAppPath = sUserAppPath
        Finally
            oVendors.Dispose()
        End Try
    End Sub

    ' 098's CADOConnection on Jet SQL: & joins text, LIKE takes *, MOD and True as Jet has them
    <Fact>
    Public Sub CADOConnectionRunsJetSql()
        If msDatabase Is Nothing Then msDatabase = MakeDatabase()
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(msDatabase))
            oConn.Open()
            Dim dtNames As DataTable = oConn.GetDataTable("SELECT [VendorName] & ':' & [VendorID] AS [Name] FROM [VendorsList] " &
                                                           "WHERE ([VendorName] LIKE '*fe*' OR [VendorID] MOD 5 = 0) AND True ORDER BY [VendorID]", "Names")
            Assert.Equal({"IQFeed:4", "Xenith:15"}, dtNames.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Name"))).ToArray())
            Assert.True(oConn.TableExists("vendorslist"))
            Assert.True(oConn.PrimaryKeyCheck("VendorsList", {"VendorID"}))
            oConn.Close()
        End Using
    End Sub

End Class
