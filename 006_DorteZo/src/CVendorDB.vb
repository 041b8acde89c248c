Imports CallaRo
Imports PelviLix

''' <summary>
''' Loads the vendor format and lookup tables into memory in Open. Every translation method reads
''' those in-memory tables, so Open must run first, and database changes are not seen until the
''' tables are reloaded.
''' </summary>
Public Class CVendorDB
    Private Const REUTERSXENIT_ID As Integer = 15
    Private Const IQFEED_VENDOR_ID As Integer = 4

#Region " Private Declarations"

    Private msDbFullName As String
    Private mdtVendors, mdtTranslation, mdtIndexes As DataTable
    Private moConn As CADOConnection
    Private mcolMonths As SortedList(Of String, String)
    Private mdtCountrySymbols As DataTable
    Private mdtVendorsList As DataTable

#End Region


    '------------------------------------------------------
    '   Name:   New
    '
    '   Inputs: sDBFullName     -   name of the access database containing definitions
    '                               of format used by various data vendors.
    '
    '   Purpose:    Constructor that creates class instance.
    '
    Public Sub New(sDbfullname As String)
        msDbFullName = sDbfullname

        ' Case-insensitive, so "z" and "Z" both give "12". The map is read letter to number when
        ' building and number to letter when parsing.
        mcolMonths = New SortedList(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        mcolMonths.Add("F", "01")
        mcolMonths.Add("G", "02")
        mcolMonths.Add("H", "03")
        mcolMonths.Add("J", "04")
        mcolMonths.Add("K", "05")
        mcolMonths.Add("M", "06")
        mcolMonths.Add("N", "07")
        mcolMonths.Add("Q", "08")
        mcolMonths.Add("U", "09")
        mcolMonths.Add("V", "10")
        mcolMonths.Add("X", "11")
        mcolMonths.Add("Z", "12")

    End Sub

    ''' <summary>Opens The Vendor DB file.</summary>
    Public Sub Open()
        Dim sSQL As String

        ' Mode=Share Deny None lets other processes open the same file. The path is taken from
        ' msDbFullName at this point, so setting DBFullName afterwards does not change the open
        ' connection.
        moConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msDbFullName)
        moConn.Open()
        mdtIndexes = moConn.GetDataTable("SELECT * FROM Indexes", "indexes")
        mdtTranslation = moConn.GetDataTable("SELECT * FROM SymbolTranslation", "Translation")
        mdtVendors = moConn.GetDataTable("SELECT * FROM VendorFormat", "VendorFormat")
        ' The left join keeps country rows that have no VendorsList match. Their vendorname is
        ' then null.
        sSQL = "SELECT CountrySpecificSymbols.*, vendorslist.vendorname " & _
               " FROM CountrySpecificSymbols left join  vendorslist on CountrySpecificSymbols.vendorid = vendorslist.vendorid"
        mdtCountrySymbols = moConn.GetDataTable(sSQL, "CountryTable")
        mdtVendorsList = moConn.GetDataTable("SELECT * FROM VendorsList", "VendorsList")

    End Sub

    ''' <summary>
    ''' The old table is disposed before reloading. If the connection is not open this returns False
    ''' and mdtTranslation stays Nothing.
    ''' </summary>
    Public Function ReOpenSymbolTranslationTable() As Boolean
        mdtTranslation.Dispose()
        mdtTranslation = Nothing
        If (moConn.State = ConnectionState.Open) Then
            mdtTranslation = moConn.GetDataTable("SELECT * FROM SymbolTranslation", "Translation")
            If (mdtTranslation IsNot Nothing) Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Runs the given SQL as is. It returns False only when there is no open connection. The
    ''' in-memory translation table is not refreshed, so ReOpenSymbolTranslationTable is needed to
    ''' see the new row.
    ''' </summary>
    Public Function InsertRecordIntoSymbolsTranslationTable(ByVal sSQL As String) As Boolean
        If moConn Is Nothing OrElse Not (moConn.State = ConnectionState.Open) Then Return False
        moConn.ExecuteNonQuery(sSQL)
        Return True
    End Function

    ''' <summary>
    ''' Every member is checked before use and then cleared, so this can be called more than once.
    ''' The tables are released before the connection is closed.
    ''' </summary>
    Public Sub Dispose()
        msDbFullName = Nothing
        If mcolMonths IsNot Nothing Then mcolMonths.Clear() : mcolMonths = Nothing

        If mdtVendors IsNot Nothing Then mdtVendors.Dispose() : mdtVendors = Nothing
        If mdtTranslation IsNot Nothing Then mdtTranslation.Dispose() : mdtTranslation = Nothing
        If mdtIndexes IsNot Nothing Then mdtIndexes.Dispose() : mdtIndexes = Nothing
        If mdtCountrySymbols IsNot Nothing Then mdtCountrySymbols.Dispose() : mdtCountrySymbols = Nothing
        If mdtVendorsList IsNot Nothing Then mdtVendorsList.Dispose() : mdtVendorsList = Nothing

        If moConn IsNot Nothing Then moConn.Close() : moConn.Dispose() : moConn = Nothing
    End Sub

    Public Property DBFullName() As String
        Get
            Return msDbFullName
        End Get
        Set(value As String)
            msDbFullName = value
        End Set
    End Property

#Region " Vendor symbols"

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translates symbol from internal format to vendor symbol format.
    ''' </summary>
    ''' <param name="nVendorID">(I) Vendor ID. </param>
    ''' <param name="sVendorID">(I) Vendor ID. </param>
    ''' <param name="sOTSymbol">(I) Internal symbol. </param>
    ''' <param name="sCountry">(I) Security's country code.</param>
    ''' <param name="sOTExchange">(I) Security's exchange code.</param>
    ''' <param name="nSymbolType">(I) hypestypes.enuSymbolType.</param>
    ''' <param name="sVendorBaseSymbol">(O) Future Base</param>
    ''' <param name="sVendorSymbol">(O) Vendor symbol. </param>
    ''' <returns>Boolean Status</returns>
    ''' --------------------------------------------------------------------------------------
    Public Function VendorSymbol(nVendorID As Integer, sVendorID As String, sOTSymbol As String, sCountry As String, sOTExchange As String,
                                 nSymbolType As enuSymbolType, ByRef sVendorBaseSymbol As String, ByRef sVendorSymbol As String) As Boolean
        ' Both outputs are cleared first. The base is set only for futures, and an unsupported
        ' type returns False with both outputs empty.
        sVendorBaseSymbol = ""
        sVendorSymbol = ""
        Select Case nSymbolType
            Case enuSymbolType.enuIndex
                sVendorSymbol = GetVendorSymbolIndexes(mdtIndexes, sOTSymbol, nVendorID, sVendorID)
            Case enuSymbolType.enuFuture
                sVendorSymbol = GetVendorSymbol(mdtVendors, sOTSymbol, nVendorID, sVendorID, nSymbolType, sVendorBaseSymbol)
            Case enuSymbolType.enuForex
                sVendorSymbol = GetVendorSymbolForex(mdtVendors, sOTSymbol, nVendorID, sVendorID)
            Case enuSymbolType.enuEqty
                sVendorSymbol = GetVendorSymbolStock(mdtVendors, sOTSymbol, sCountry, sOTExchange, nVendorID, sVendorID)
            Case enuSymbolType.enuOption
                sVendorSymbol = GetVendorSymbolOption(mdtVendors, sOTSymbol, nVendorID, sVendorID)
            ' These types use the internal symbol as the vendor symbol.
            Case enuSymbolType.enuEconomicReport, enuSymbolType.enuBond, enuSymbolType.enuBondFuture, enuSymbolType.enuConvertible, enuSymbolType.enuTreasury, enuSymbolType.enuEquitiesOption, enuSymbolType.enuSwap, enuSymbolType.enuPreferredStock
                sVendorSymbol = sOTSymbol
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate Stock symbol from Dalriza format to vendor format 
    ''' </summary>
    ''' <param name="oTable">(I) Vendor format data table.</param>
    ''' <param name="sOTSymbol">(I) Dalriza symbol</param>
    ''' <param name="sCountry">(I) Security's country code.</param>
    ''' <param name="sExchange">(I) Security's exchange code.</param> 
    ''' <param name="nVendorID">(I) vendor ID.</param>
    ''' <param name="sVendorId">(I)Vendor ID.</param>
    ''' <returns> returns vendor symbol</returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetVendorSymbolStock(oTable As DataTable, sOTSymbol As String, sCountry As String, sExchange As String, nVendorID As Integer, sVendorId As String) As String
        Dim sClassFormat As String = String.Empty
        Dim sVendorSymbol As String = sOTSymbol

        If oTable Is Nothing Then Return sVendorSymbol
        If sVendorSymbol.IndexOf(".") < 0 Then Return sVendorSymbol
        Dim dataRows As DataRow() = oTable.Select("index = " & nVendorID)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sVendorSymbol
        ' A DBNull column is not Nothing. It becomes "" through ToString and is caught by the
        ' length check below.
        If dataRows(0)("ClassFormat") Is Nothing Then Return sVendorSymbol
        sClassFormat = dataRows(0)("ClassFormat").ToString().Trim()
        If sClassFormat.Length = 0 Then Return sVendorSymbol
        If Not TranslateStockClassByVendor(nVendorID, sVendorId, sOTSymbol, sClassFormat, sVendorSymbol) Then
            sVendorSymbol = sOTSymbol
        End If
        Return sVendorSymbol
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate Stock symbol from Dalriza format to vendor format 
    ''' </summary>
    ''' <param name="nVendorID">(I) vendor ID.</param> 
    ''' <param name="sVendorID">(I)Vendor ID.</param>
    ''' <param name="sOTSymbol">(I) Dalriza symbol</param> 
    ''' <param name="sFormat">(I)format to be used to build stock symbol</param> 
    ''' <param name="sSymbol">(O) Vendor symbol</param>  
    ''' <returns>returns true if it could translate symbol successfully, otherwise returns false</returns>
    ''' --------------------------------------------------------------------------------------
    Private Function TranslateStockClassByVendor(nVendorID As Integer, sVendorID As String, sOTSymbol As String, sFormat As String,
                                                 ByRef sSymbol As String) As Boolean

        Dim nIndex As Integer = -1
        Dim sBase As String = String.Empty
        Dim sSuffix As String = String.Empty
        nIndex = sOTSymbol.IndexOf(".")
        sBase = sOTSymbol.Substring(0, nIndex)
        sSuffix = sOTSymbol.Substring(nIndex + 1)
        sSymbol = sFormat
        If sSymbol.IndexOf("%B") >= 0 Then sSymbol = sSymbol.Replace("%B", sBase)
        If sSymbol.IndexOf("%C") >= 0 Then
            sSymbol = sSymbol.Replace("%C", sSuffix)
        ElseIf sSymbol.IndexOf("%c") >= 0 Then
            sSymbol = sSymbol.Replace("%c", sSuffix.ToLower())
        End If
        ' Replace is case-sensitive while this comparison is not, so a format using lower-case
        ' "%b" stays unchanged and fails here.
        If StrComp(sSymbol, sFormat, CompareMethod.Text) = 0 Then Return False
        ' there were unresolved placeholders
        If sSymbol.IndexOf("%") >= 0 Then Return False
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate Forex to Vendor format 
    ''' </summary>
    ''' <param name="oTable">(I) Vendor format data table.</param>
    ''' <param name="sOTSymbol">(I) Dalriza symbol</param> 
    ''' <param name="nVendorID">(I) vendor ID.</param>
    ''' <param name="sVendorId">(I)Vendor ID.</param>
    ''' <returns>returns vendor symbol</returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetVendorSymbolForex(oTable As DataTable, sOTSymbol As String, nVendorID As Integer, sVendorId As String) As String
        Dim sCurrencySeparator, sContributorSeparator, sSpotIndicator, sDefContributor As String
        Dim sContract As String
        Dim sVendorformat As String
        Dim sVendorSymbol As String

        sSpotIndicator = String.Empty
        sCurrencySeparator = String.Empty
        sContributorSeparator = String.Empty
        sDefContributor = String.Empty
        sVendorformat = String.Empty
        sContract = String.Empty
        sVendorSymbol = ""

        sVendorSymbol = sOTSymbol
        If oTable Is Nothing Then Return sVendorSymbol

        Dim dataRows As DataRow() = oTable.Select("index = " & nVendorID)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sVendorSymbol
        sVendorformat = dataRows(0)("ForexFormat").ToString().Trim()

        sCurrencySeparator = dataRows(0)("CurrencySeparator").ToString().Trim()
        sContributorSeparator = dataRows(0)("ContributorSeparator").ToString().Trim()
        sSpotIndicator = dataRows(0)("SpotIndicator").ToString().Trim()
        sDefContributor = dataRows(0)("DefaultContributor").ToString().Trim()
        sContract = dataRows(0)("DefaultRefCurrency").ToString().Trim()
        If Not TranslateForexByVendor(nVendorID, sVendorId, sOTSymbol, sVendorformat, sCurrencySeparator, sContributorSeparator, sSpotIndicator, sDefContributor, sContract, sVendorSymbol) Then
            sVendorSymbol = sOTSymbol
        End If
        Return sVendorSymbol
    End Function


    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate symbol to vendor format.
    ''' </summary>
    ''' <param name="sOTSymbol">(I) Security's OT internal symbol (Ric, Clip,etc.) </param>
    ''' <param name="sVendorBase">(O) Vendor Base future symbol.</param>
    ''' <param name="nVendorID">(I) vendor ID.</param> 
    ''' <param name="sVendorId">(I)Vendor ID.</param>
    ''' <returns>Returns vendor symbol</returns>
    ''' -------------------------------------------------------------------------------
    Private Function GetVendorSymbol(oTable As DataTable, sOTSymbol As String, nVendorID As Integer, sVendorId As String,
                                     nSymbolType As enuSymbolType, ByRef sVendorBase As String) As String
        Dim sVendorSymbol As String = ""
        Dim sFormat As String

        Dim bIsContFuture As Boolean = False

        ' Requires more than two characters, so ".." on its own is not a continuous future.
        If sOTSymbol.Length > 2 AndAlso sOTSymbol.EndsWith("..") Then bIsContFuture = True

        Dim dataRows As DataRow() = oTable.Select("index = " & nVendorID)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sOTSymbol

        If bIsContFuture = True Then
            sFormat = dataRows(0)("ContFormat").ToString().Trim()
        Else
            sFormat = dataRows(0)("FutureFormat").ToString().Trim()
        End If

        ' Walks back from "=", or from the end, to just after the last digit. For "ESZ5", nIndex
        ' is 4.
        Dim nIndex As Integer = sOTSymbol.Length
        If sOTSymbol.IndexOf("=") <> -1 Then nIndex = sOTSymbol.IndexOf("=")

        While nIndex > 0 AndAlso Not Char.IsDigit(sOTSymbol(nIndex - 1))
            nIndex -= 1
        End While
        ' At least three characters must come before the year's end (a base, a month and a year
        ' digit), or the symbol is returned unchanged. Continuous futures skip this check.
        If (nIndex < 3 OrElse Not Char.IsDigit(sOTSymbol(nIndex - 1))) AndAlso bIsContFuture = False Then
            Return sOTSymbol
        End If

        If bIsContFuture = False Then
            ' Drops the month and year, so "ESZ5" gives "ES".
            sVendorBase = sOTSymbol.Substring(0, nIndex - 2).Trim
        Else
            sVendorBase = sOTSymbol.Substring(0, sOTSymbol.Length - 2).Trim
        End If
        If sVendorBase.Length = 0 Then
            modOTError.Log("Future base symbol is empty")
            Return sOTSymbol
        End If

        Dim bFound As Boolean = False
        ' The same variable is both input and output. When the base is not in the translation
        ' table it stays as parsed, and the caller receives the translated base through ByRef.
        GetVendorSpecificSymbolFromTranslation(nVendorID, sVendorId, sVendorBase, nSymbolType, sVendorBase, bFound)

        If bIsContFuture = True Then
            If Not TranslateContFutureByVendor(sOTSymbol, sVendorBase, sFormat, sVendorSymbol) Then
                sVendorSymbol = sOTSymbol
            End If
        Else
            If Not TranslateFutureByVendor(sOTSymbol, sVendorBase, sFormat, sVendorSymbol) Then
                sVendorSymbol = sOTSymbol
            End If
        End If

        Return sVendorSymbol
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translates option to Vendor format
    ''' </summary>
    ''' <param name="oTable">(I) Vendor format data table.</param>
    ''' <param name="sOTSymbol">(I) Dalriza symbol</param> 
    ''' <param name="nVendorID">(I) vendor ID. </param>
    ''' <param name="sVendorId">(I) Vendor Id (ric code, reuters code etc.)</param>
    ''' <returns>Returns vendor symbol </returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetVendorSymbolOption(oTable As DataTable, sOTSymbol As String, nVendorID As Integer, sVendorId As String) As String
        Dim sOptionFormat As String
        Dim dataRows As DataRow()
        Dim sOTSymbolRoot As String = ""
        Dim bCall As Boolean
        Dim dtExpirationDate As Date
        Dim fStrikePrice As Single
        Dim nStrikePrice As Integer
        Dim nStrikePriceDec As Integer
        Dim sOTSymbolWithoutRoot As String = String.Empty

        dataRows = oTable.Select("index = " & nVendorID)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sOTSymbol
        sOptionFormat = dataRows(0)("OptionFormat").ToString().Trim()

        If Not ParseOptionSymbol(sOTSymbol, bCall, sOTSymbolWithoutRoot, dtExpirationDate, fStrikePrice) Then
            Return sOTSymbol
        End If
        ' An empty OptionFormat falls back to the built-in builders.
        If sOptionFormat.Length = 0 Then
            If nVendorID = REUTERSXENIT_ID Then
                Return BuildOptionSymbolReutersXenith(bCall, sOTSymbolWithoutRoot, dtExpirationDate, fStrikePrice)
            Else
                Return BuildOptionSymbolOSI(bCall, sOTSymbolWithoutRoot, dtExpirationDate, fStrikePrice)
            End If
        End If

        nStrikePrice = CInt(Math.Truncate(fStrikePrice))
        ' Rounding to three places first absorbs Single precision noise before flooring, so a
        ' strike of 42.5 gives 42 and 500.
        nStrikePriceDec = CInt(Math.Floor(Math.Round(fStrikePrice - nStrikePrice, 3) * 1000))

        sOTSymbolRoot = String.Format(sOptionFormat,
                                      sOTSymbolWithoutRoot,
                                      dtExpirationDate, dtExpirationDate, dtExpirationDate,
                                      MonthCode(bCall, dtExpirationDate.Month),
                                      TIIf(bCall, "C", "P"),
                                      fStrikePrice, nStrikePrice, nStrikePriceDec)
        Return sOTSymbolRoot
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translates Index to Vendor format 
    ''' </summary>
    ''' <param name="oTable">(I) Vendor format data table.</param>
    ''' <param name="sOTSymbol">(I) Dalriza symbol</param> 
    ''' <param name="nVendorId">(I)Vendor Id num.</param>
    ''' <param name="sVendorID">(I) Vendor Id string (ric code, reuters code etc.)</param>
    ''' <returns>returns vendor symbol</returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetVendorSymbolIndexes(oTable As DataTable, sOTSymbol As String, nVendorId As Integer, sVendorID As String) As String
        Dim dataRows As DataRow()
        Dim sVendorSymbol As String
        dataRows = oTable.Select("OTSymbol = '" & sOTSymbol & "'")
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then
            sVendorSymbol = String.Empty
        Else
            sVendorSymbol = dataRows(0)(sVendorID).ToString().Trim()
        End If

        If sVendorSymbol.Length = 0 Then    ' not found in the lookup, see if we can return VS
            sVendorSymbol = sOTSymbol
            If nVendorId = REUTERSXENIT_ID Then
                If sOTSymbol.StartsWith("$") Then
                    sVendorSymbol = "." & sOTSymbol.Substring(1)
                ElseIf Not sOTSymbol.StartsWith(".") Then
                    sVendorSymbol = "." & sOTSymbol
                End If
            End If
        End If
        Return sVendorSymbol

    End Function

#End Region

#Region " Dalriza Symbols"

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translates symbol to Dalriza format.
    ''' </summary>
    ''' <param name="nVendorID">(I) vendor ID. </param>
    ''' <param name="sVendorID">(I) Vendor Id (string).</param>
    ''' <param name="sVendorSymbol">(I) Vendor Specific symbol</param>
    ''' <param name="nSymbolType">(I) enuSymbolType</param>
    ''' <param name="sGalvevanSymbol">(O) Dalriza symbol </param>
    ''' <returns>Returns true if it returns translation successfully </returns>
    ''' --------------------------------------------------------------------------------------
    Public Function GalvevanSymbol(nVendorID As Integer, sVendorID As String, sVendorSymbol As String, sCountry As String, sExchange As String,
                               nSymbolType As enuSymbolType, ByRef sGalvevanSymbol As String) As Boolean

        ' Always returns True. Types with no handler pass through unchanged, and forex uses the
        ' vendor defaults from the table.
        Select Case nSymbolType
            Case enuSymbolType.enuIndex   'For indexes
                sGalvevanSymbol = GetGalvevanSymbol(mdtIndexes, nVendorID, sVendorID, sVendorSymbol)

            Case enuSymbolType.enuFuture ''for futures
                sGalvevanSymbol = GetGalvevanSymbolFuture(mdtVendors, nVendorID, sVendorID, sVendorSymbol)

            Case enuSymbolType.enuForex  'for forex
                sGalvevanSymbol = GalvevanSymbol_Forex(nVendorID, sVendorID, sVendorSymbol, "", "")

            Case enuSymbolType.enuEqty  'for Stocks symbol
                sGalvevanSymbol = GalvevanSymbol_Stock(nVendorID, sVendorID, sVendorSymbol)

            Case Else    'for others symbol type stocks,option,
                sGalvevanSymbol = sVendorSymbol
        End Select
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate stock symbol to Dalriza format 
    ''' </summary>
    ''' <param name="nVendorID">(I)Vendor Id num.</param>
    ''' <param name="sVendorID">(I) Vendor Id string (ric code, reuters code etc.)</param>
    ''' <param name="sVendorSymbol">(I) Vendor Specific symbol</param>
    ''' <returns>returns Dalriza symbol of empty string if vendor symbol is not correct</returns>
    ''' --------------------------------------------------------------------------------------
    Public Function GalvevanSymbol_Stock(nVendorID As Integer, sVendorID As String, sVendorSymbol As String) As String
        Dim sClassFormat As String = String.Empty
        Dim sGalvevanSymbol As String = String.Empty

        sGalvevanSymbol = sVendorSymbol
        If mdtVendors Is Nothing Then Return sGalvevanSymbol

        Dim dataRows As DataRow() = mdtVendors.Select("index = " & nVendorID)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sGalvevanSymbol
        sClassFormat = dataRows(0)("ClassFormat").ToString().Trim
        If sClassFormat.Length = 0 Then Return sGalvevanSymbol
        If Not GetDalrizaStockClassSymbol(sVendorSymbol, sClassFormat, sGalvevanSymbol) Then
            sGalvevanSymbol = sVendorSymbol
        End If
        Return sGalvevanSymbol
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate symbol to Dalriza format.
    ''' </summary>
    ''' <param name="sVendorSymbol">(I) sVendor Specific symbol.</param>
    ''' <param name="sFormat">(I) class format.</param>
    ''' <param name="sSymbol">(O) Dalriza symbol.</param>
    ''' <returns>Returns true if it returns translation successfully </returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetDalrizaStockClassSymbol(sVendorSymbol As String, sFormat As String, ByRef sSymbol As String) As Boolean
        Dim sTemp As String = String.Empty
        Dim sSuffix As String = String.Empty
        sSymbol = sVendorSymbol
        Dim nIndex As Integer = sFormat.IndexOf("%C")
        If nIndex < 0 Then Return False
        Dim sClass As String = sFormat.Substring(2, nIndex - 2)
        If sClass.Length = 0 Then Return False
        ' Splits at the first place the separator occurs in the symbol.
        nIndex = sVendorSymbol.IndexOf(sClass)
        If nIndex < 0 Then Return False
        sTemp = sVendorSymbol.Substring(0, nIndex)
        sSuffix = sVendorSymbol.Substring(nIndex + sClass.Length)
        sSymbol = sTemp & "." & sSuffix
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate fuiture symbol from vendor format to Dalriza format 
    ''' </summary>
    ''' <param name="nVendorID">(I) vendor ID.</param>
    ''' <param name="sVendorID">(I) Vendor Id (string) (ric code, reuters code etc.)</param>
    ''' <param name="sVendorSymbol">(I) Vendor Specific symbol</param>
    ''' <returns>Dalriza Symbol.</returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetGalvevanSymbolFuture(oTable As DataTable, nVendorId As Integer, sVendorID As String, sVendorSymbol As String) As String
        Dim sDeliveryMonth As String = ""
        Dim sDeliveryYear As String = ""
        Dim sFutFormat As String = ""
        Dim dataRows As DataRow()

        Dim sVendorBase As String = ""
        Dim sFutureBase As String = ""
        Dim sGalvevanSymbol As String
        Dim bFound As Boolean = False

        sGalvevanSymbol = sVendorSymbol
        dataRows = oTable.Select("Index = " & nVendorId)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sGalvevanSymbol
        sFutFormat = dataRows(0)("FutureFormat").ToString()

        If Not DetermineMonthYearBase(sFutFormat, sVendorSymbol, sDeliveryMonth, sDeliveryYear, sVendorBase) Then
            Return sGalvevanSymbol
        End If
        GetDalrizaSpecificSymbolFromTranslation(nVendorId, sVendorBase, enuSymbolType.enuFuture, sFutureBase, bFound)
        ' The internal future layout, in the token syntax of BuildVendorFutureSymbol.
        sFutFormat = "[B],[M],[Y1]"

        If Not BuildVendorFutureSymbol(sDeliveryMonth, sDeliveryYear, sFutureBase, "", sFutFormat, sGalvevanSymbol) Then
            sGalvevanSymbol = sVendorSymbol
        End If

        Return sGalvevanSymbol
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translates Vendor symbol per table of well known index symbols. 
    ''' </summary>
    ''' <param name="nVendorId">(I) Vendor ID </param>
    ''' <param name="sVendorID">(I) Vendor Id (string)</param>
    ''' <param name="sVendorSymbol">(I) Vendor Specific Symbol.</param>
    ''' <returns>returns Dalriza Symbol.</returns>
    ''' --------------------------------------------------------------------------------------
    Private Function GetGalvevanSymbol(oTable As DataTable, nVendorId As Integer, sVendorID As String, sVendorSymbol As String) As String
        Dim dataRows As DataRow()
        Dim sGalvevanSymbol As String = sVendorSymbol
        dataRows = oTable.Select(sVendorID & " = '" & sVendorSymbol & "'")
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sGalvevanSymbol
        sGalvevanSymbol = dataRows(0)("OTSymbol").ToString().Trim()
        If sGalvevanSymbol.Length = 0 Then sGalvevanSymbol = sVendorSymbol
        Return sGalvevanSymbol

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Transforms forex symbol from Factset or Vendor format to DalriZa format. 
    ''' </summary>
    ''' <param name="nVendorID">(I) Vendor ID (1-4)</param>
    ''' <param name="sVendorID">(I) Vendor Id (string)</param>
    ''' <param name="sVendorSymbol">(I)Vendor Specific Symbol.</param>
    ''' <param name="sDefaultContributor">(I) Default contributor symbol</param>
    ''' <param name="sDefaultContract">(I) Default contract symbol</param>
    ''' <returns>returns Dalriza Symbol.</returns>
    ''' --------------------------------------------------------------------------------------
    Public Function GalvevanSymbol_Forex(nVendorID As Integer, sVendorID As String, sVendorSymbol As String, sDefaultContributor As String, sDefaultContract As String) As String
        Dim i As Integer
        Dim nLetters As Integer = 0
        Dim bSpotRateCode As Boolean = False
        Dim sCurrBase As String = String.Empty
        Dim sCurrencySeparator As String = String.Empty
        Dim sBase As String = String.Empty
        Dim sContributorSeparator As String = String.Empty
        Dim sVendorFirstCurr As String = String.Empty
        Dim sVendorSecondCurr As String = String.Empty
        Dim sVendorContributor As String = String.Empty
        Dim sDefaultVendorContributor As String = String.Empty
        Dim sSpotForwardRate As String = String.Empty
        Dim sGalvevanSymbol As String = String.Empty
        Dim dataRows As DataRow()
        Dim sVendorKey As String = String.Empty

        sGalvevanSymbol = sVendorSymbol
        If mdtVendors Is Nothing OrElse mdtTranslation Is Nothing Then Return sGalvevanSymbol
        dataRows = mdtVendors.Select("index = " & nVendorID)
        If dataRows Is Nothing OrElse dataRows.Length = 0 Then Return sGalvevanSymbol
        sCurrBase = dataRows(0)("ForexFormat").ToString().Trim()

        If (nVendorID = IQFEED_VENDOR_ID) Then
            ' Counts only the leading run of letters. For this vendor, seven or more letters
            ' starting with B or T mean a one-letter contributor in front of the currency pair.
            For i = 0 To sVendorSymbol.Length - 1
                If (Char.IsLetter(sVendorSymbol(i))) Then
                    nLetters = nLetters + 1
                Else
                    Exit For
                End If
            Next
            If (nLetters >= 7) Then
                If (Char.ToUpper(sVendorSymbol(0)) = "B"c) Then
                    sCurrBase = "%C%B%F"
                ElseIf (Char.ToUpper(sVendorSymbol(0)) = "T"c) Then
                    sCurrBase = "%C%B%F"
                End If
            End If
        End If

        sCurrencySeparator = dataRows(0)("CurrencySeparator").ToString().Trim()
        sContributorSeparator = dataRows(0)("ContributorSeparator").ToString().Trim()
        sDefaultVendorContributor = dataRows(0)("DefaultContributor").ToString().Trim()
        ' The parse works on the table format, or on the contributor-first format chosen above.
        If Not ParseVendorForexSymbol(sCurrBase, sCurrencySeparator, sContributorSeparator, sVendorSymbol, sVendorSymbol.Length, sVendorFirstCurr, sVendorSecondCurr, sVendorContributor, sSpotForwardRate, 32) Then
            Return sGalvevanSymbol
        End If

        If sVendorID.ToUpper() = "DTN" Then
            'convert BC to B & TN to T
            Select Case sVendorContributor.ToUpper()
                ' These contributor codes are shortened to the single letters used by the internal
                ' form.
                Case "BC"
                    sVendorContributor = "B"
                Case "TN"
                    sVendorContributor = "T"
            End Select
        End If

        If sDefaultContributor IsNot Nothing AndAlso sDefaultContributor.Length <> 0 Then
            ' A default contributor passed in by the caller overrides the vendor's default from
            ' the table.
            sDefaultVendorContributor = sDefaultContributor
        End If
        ' The comparison ignores case. sDefaultContributor is cleared as well, so the build step
        ' cannot put the dropped default back.
        If StrComp(sVendorContributor, sDefaultVendorContributor, CompareMethod.Text) = 0 Then
            sVendorContributor = ""
            sDefaultContributor = ""
        End If
        ' When the caller gives a default contract and the symbol has no rate code, the default
        ' becomes the rate code. Otherwise "A0" is the default, and a rate code equal to it is
        ' dropped.
        If sSpotForwardRate.Length = 0 AndAlso sDefaultContract.Length > 0 Then
            sSpotForwardRate = sSpotForwardRate & sDefaultContract
        Else
            If sDefaultContract.Length = 0 Then sDefaultContract = "A0"
            If StrComp(sSpotForwardRate, sDefaultContract, CompareMethod.Text) = 0 Then
                sSpotForwardRate = ""
            End If
        End If

        sVendorKey = sVendorFirstCurr & sCurrencySeparator & sVendorSecondCurr
        ' The key includes the vendor's currency separator. When the key is not in the translation
        ' table, the base is the two currencies joined with no separator.
        GetDalrizaSpecificSymbolFromTranslation(nVendorID, sVendorKey, enuSymbolType.enuForex, sBase, bSpotRateCode)
        If Not bSpotRateCode Then sBase = sVendorFirstCurr & sVendorSecondCurr

        ' The rate code is passed as both the rate and the spot indicator. The result is written
        ' into sVendorKey, which is then returned.
        If Not BuildVendorForexSymbol("%B%S%C %F", sBase, sVendorContributor, sContributorSeparator, sSpotForwardRate, sSpotForwardRate,
                                      sDefaultContributor, sVendorKey) Then
            Return sGalvevanSymbol
        End If
        sGalvevanSymbol = sVendorKey
        Return sGalvevanSymbol
    End Function

#End Region

    Public Function GetForexContributors(ByRef asCode() As String, ByRef asDescription() As String, ByRef nNumContributors As Integer) As Boolean
        Return GetTableData("ForexContributors", asCode, asDescription, nNumContributors)
    End Function

    Public Function GetForexSpotForwardRateCodes(ByRef asCode() As String, ByRef asDescription() As String, ByRef nNumStopForwardRateCodes As Integer) As Boolean
        Return GetTableData("ForexSpotForwardCodes", asCode, asDescription, nNumStopForwardRateCodes)
    End Function

    ''' <summary>
    ''' Groups suffixes as country, then exchange, then suffix. Country keys ignore case and
    ''' exchange keys do not. It always returns True, with an empty dictionary when the vendor has
    ''' no rows.
    ''' </summary>
    Public Function GetExchangeSuffixes(nVendorId As Integer, ByRef colExchangeSuffixes As Dictionary(Of String, Dictionary(Of String, String))) As Boolean
        Dim sFilter As String
        Dim dataRows As DataRow()
        Dim colExch As Dictionary(Of String, String) = Nothing

        sFilter = "VendorID=" & nVendorId

        colExchangeSuffixes = New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.CurrentCultureIgnoreCase)
        dataRows = mdtCountrySymbols.Select(sFilter)
        For Each dataRow As DataRow In dataRows
            If Not colExchangeSuffixes.TryGetValue(CStr(dataRow("CountryCode")), colExch) Then
                colExch = New Dictionary(Of String, String)()
                colExchangeSuffixes.Add(CStr(dataRow("CountryCode")), colExch)
            End If
            ' A repeated Exchange within one country makes Add throw, and a null column makes CStr
            ' throw.
            colExch.Add(CStr(dataRow("Exchange")), CStr(dataRow("Suffix")))
        Next
        Return True
    End Function

#Region " Symbols translation"

    ''' <summary>
    ''' Month and year are the two characters before "=" when there is one, otherwise before any
    ''' trailing non-digits. The suffix is everything from that point on, including "=". "ESZ5=X"
    ''' gives month Z, year 5 and suffix "=X". On False, sVendorSymbol is left untouched.
    ''' </summary>
    Protected Function TranslateFutureByVendor(sOTSymbol As String, sVendorBase As String, sVendorformat As String, ByRef sVendorSymbol As String) As Boolean
        Dim nIndex As Integer
        Dim sDelMonth, sDelYear, sOTFutBase, sOTFutSuffix As String

        If sOTSymbol.Length = 0 OrElse sVendorformat.Length = 0 OrElse sVendorBase.Length = 0 Then Return False

        sVendorSymbol = sOTSymbol
        ' Short symbols and continuous symbols are returned unchanged with True.
        If sOTSymbol.Length < 3 Then Return True
        If sOTSymbol.EndsWith("..") Then Return True

        If sVendorBase.Trim.Length = 0 Then Return True

        If sOTSymbol.IndexOf("=") <> -1 Then
            sOTFutSuffix = sOTSymbol.Substring(sOTSymbol.IndexOf("="))
            nIndex = sOTSymbol.IndexOf("=")
        Else
            nIndex = sOTSymbol.Length
            While nIndex > 0 AndAlso Not Char.IsDigit(sOTSymbol(nIndex - 1))
                nIndex -= 1
            End While
            sOTFutSuffix = sOTSymbol.Substring(nIndex)
        End If


        sDelYear = sOTSymbol.Substring(nIndex - 1, 1)
        sDelMonth = sOTSymbol.Substring(nIndex - 2, 1)
        sOTFutBase = sOTSymbol.Substring(0, nIndex - 2)

        ' sVendorBase is never empty here, because of the check above, so the vendor base always
        ' replaces the parsed base.
        If sVendorBase.Length > 0 Then sOTFutBase = sVendorBase

        If Not BuildVendorFutureSymbol(sDelMonth, sDelYear, sOTFutBase, sOTFutSuffix, sVendorformat, sVendorSymbol) Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Function TranslateContFutureByVendor(sOTSymbol As String, sVendorBase As String, sVendorformat As String, ByRef sVendorSymbol As String) As Boolean
        Dim sVendorPrefix As String
        Dim sVendorSuffix As String
        Dim bFound As Boolean

        If sOTSymbol.Length = 0 OrElse sVendorformat.Length = 0 OrElse sVendorBase.Length = 0 Then Return False

        sVendorSymbol = sOTSymbol
        If sOTSymbol.Length < 3 Then Return True

        ' Formats containing "%NC" keep the internal symbol as it is.
        If sVendorformat.IndexOf("%NC") <> -1 Then Return True

        sVendorPrefix = GetPrefixSuffix(sVendorformat, True, bFound)
        sVendorSuffix = GetPrefixSuffix(sVendorformat, False, bFound)

        sVendorSymbol = sVendorPrefix & sVendorBase & sVendorSuffix

        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Builds vendor future/continuous future symbol using supplied parameters:
    ''' </summary>
    ''' <param name="sMonth">Delivery month </param>
    ''' <param name="sYear">Delivery Year</param>
    ''' <param name="sBase"> Future Base Symbol </param>
    ''' <param name="sSuffix">Future Schedule (%S)</param>
    ''' <param name="sVendorformat">Format string, for example for ICE "%B%m_1%Y_2" </param>
    ''' <param name="sVendorSymbol">(returned) Vendor symbol in vendor specific format if sucess, original OT symbol otherwise </param>
    ''' <returns></returns>
    ''' --------------------------------------------------------------------------------------
    Protected Function BuildVendorFutureSymbol(sMonth As String, sYear As String, sBase As String, sSuffix As String, sVendorformat As String,
                                               ByRef sVendorSymbol As String) As Boolean
        Dim sToken As String
        Dim sFutureFormat As String
        Dim nLength As Integer
        Dim arrstrFormat As String()

        Dim i As Integer
        Dim nYear As Integer

        sFutureFormat = sVendorformat
        If sFutureFormat.Length = 0 Then Return False
        sVendorSymbol = ""

        arrstrFormat = sFutureFormat.Split(","c)
        If arrstrFormat.Length = 0 Then
            sVendorSymbol = sVendorSymbol & sSuffix
            Return True
        End If

        sVendorSymbol = ""
        For i = 0 To arrstrFormat.Length - 1
            sToken = arrstrFormat(i).Trim.Substring(1, arrstrFormat(i).Trim.Length - 2).ToLower()
            Select Case sToken(0)
                Case "b"c        'Future base
                    sVendorSymbol = sVendorSymbol & sBase
                    Continue For

                Case "y"c
                    ' The character after "y" must be a digit. Widths other than 1, 2 and 4 add
                    ' nothing.
                    nLength = CInt(sToken(1).ToString())
                    Select Case nLength
                        Case 2, 4
                            ' A one-digit year is widened through GetContractYear, so the result
                            ' depends on the current date.
                            nYear = GetContractYear(Integer.Parse(sYear))
                            If nLength = 4 Then
                                sVendorSymbol = sVendorSymbol & nYear.ToString("0000")
                            Else
                                sVendorSymbol = sVendorSymbol & (nYear Mod 100).ToString("00")
                            End If
                        Case 1        ' one digit year
                            ' [Y1] copies the year text as given and does not check it.
                            sVendorSymbol = sVendorSymbol & sYear
                    End Select
                    Continue For

                Case "m"c
                    If sToken.Length > 1 AndAlso sToken(1) = "n"c Then
                        ' An unknown month letter fails the whole build, and the caller then keeps
                        ' the internal symbol.
                        If mcolMonths.ContainsKey(sMonth) Then
                            sVendorSymbol = sVendorSymbol & mcolMonths(sMonth)
                        Else
                            Return False
                        End If
                    Else
                        sVendorSymbol = sVendorSymbol & sMonth
                    End If
                    Continue For

                Case "s"c
                    Continue For

                Case Else
                    sVendorSymbol = sVendorSymbol & sToken
            End Select
        Next
        sVendorSymbol = sVendorSymbol & sSuffix
        Return True

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Translate Forex from OT (Dalriza) to Vendor format 
    ''' </summary>
    ''' <param name="sOTSymbol">(I) Dalriza symbol </param>
    ''' <param name="sVendorformat">(I) Vendor format for the symbol</param>
    ''' <param name="sCurrencySeparator">(I) Currency Separator (Boeberi for example)</param>
    ''' <param name="sContributorSeparator">(I) Persistent Separator</param>
    ''' <param name="sSpotIndicator">(I) Spot Indicator used by the Vendor</param>
    ''' <param name="sDefaultContributor">(I)Default Principal Contributor</param>
    ''' <param name="sDefaultRefCurrency">(I)Default second currency</param>
    ''' <param name="sVendorSymbol">(O) Vendor specific symbol</param>
    ''' <returns>returns true if it returns translation successfully</returns>
    ''' --------------------------------------------------------------------------------------
    Protected Function TranslateForexByVendor(nVendorID As Integer, sVendorId As String, sOTSymbol As String, sVendorformat As String, sCurrencySeparator As String,
                                              sContributorSeparator As String, sSpotIndicator As String, sDefaultContributor As String,
                                              sDefaultRefCurrency As String, ByRef sVendorSymbol As String) As Boolean
        Dim sFirstCurr, sSecondCurr As String
        Dim sContributor, sSpotForwardRateCode As String
        Dim bFound As Boolean
        Dim sOTKey As String
        Dim sVendorKey As String = ""

        If sVendorformat.Length = 0 OrElse sOTSymbol.Length = 0 Then Return False

        sFirstCurr = String.Empty
        sSecondCurr = String.Empty
        sContributor = String.Empty
        sSpotForwardRateCode = String.Empty

        sVendorSymbol = sOTSymbol
        If sOTSymbol.Length < 3 Then Return True        ' to handle PRLC, PRLD format for quantum market data

        If Not ParseOTForexSymbol(sOTSymbol, sFirstCurr, sSecondCurr, sContributor, sSpotForwardRateCode) Then Return False

        ' A single-currency symbol is read as the quoted currency. The default reference currency
        ' becomes the first currency, so with default "USD" the symbol "JPY" becomes USD and JPY.
        If sSecondCurr.Length = 0 Then
            sSecondCurr = sFirstCurr
            sFirstCurr = sDefaultRefCurrency
        End If

        'As per REVIEW comment cod eis added to ensure that Symbol conversion is done as per ReutersExenith specifications 
        'For currency pair XXX/USD or USD/XXX we drop Reuters default USD - just pass currency other than USD.
        If nVendorID = REUTERSXENIT_ID Then
            If String.Compare(sFirstCurr, "USD", ignorecase:=True) = 0 Then
                sFirstCurr = String.Empty
            ElseIf String.Compare(sSecondCurr, "USD", ignorecase:=True) = 0 Then
                sSecondCurr = String.Empty
            End If
        End If

        sOTKey = sFirstCurr & sSecondCurr
        ' The translation key is the two currencies with no separator. When no row is found, the
        ' vendor's currency separator is inserted between them.
        GetVendorSpecificSymbolFromTranslation(nVendorID, sVendorId, sOTKey, enuSymbolType.enuForex, sVendorKey, bFound)
        If Not bFound Then sVendorKey = sFirstCurr & sCurrencySeparator & sSecondCurr

        If nVendorID = IQFEED_VENDOR_ID Then
            'convert BC to B & TN to T
            Select Case sContributor.ToUpper()
                Case "BC"
                    sContributor = "B"
                Case "TN"
                    sContributor = "T"
            End Select
            ' And binds tighter than OrElse here. The format switches to "%C%B%F" when the
            ' contributor is "B" (any case) or "T", or when there is no contributor and the
            ' default is "B" or "T". This mirrors the seven-letter rule in GalvevanSymbol_Forex.
            If Not (sContributor.ToUpper() <> "B" AndAlso sContributor <> "T") OrElse
                sContributor = "" And (sDefaultContributor = "B" Or sDefaultContributor = "T") Then
                sVendorformat = "%C%B%F"
            End If
        End If
        Return BuildVendorForexSymbol(sVendorformat, sVendorKey, sContributor, sContributorSeparator, sSpotForwardRateCode, sSpotIndicator,
                                      sDefaultContributor, sVendorSymbol)
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    '''  Parses IV forex symbol 
    ''' </summary>
    ''' <param name="sOTSymbol">(I) Vendor Specific symbol </param>
    ''' <param name="sFirstCurr">(O) First Currency </param>
    ''' <param name="sSecondCurr">(O) Second And Thrid Currency (optional)</param>
    ''' <param name="sContributor">(O) Principal Contributor code </param>
    ''' <param name="sSpotForwardRateCode">(O) Spot or forward rate code</param>
    ''' <returns>returns true if it could parse successfully else returns false</returns>
    ''' --------------------------------------------------------------------------------------
    Friend Function ParseOTForexSymbol(sOTSymbol As String, ByRef sFirstCurr As String, ByRef sSecondCurr As String, ByRef sContributor As String,
                                       ByRef sSpotForwardRateCode As String) As Boolean
        Dim eState As enuForexSymbolState = enuForexSymbolState.enuFirstCurrency
        Dim nSymbolLen As Integer, nIndex As Integer
        nSymbolLen = sOTSymbol.Length

        Dim nLen As Integer
        nLen = 0
        nIndex = 0
        If nSymbolLen < 3 Then Return False

        sFirstCurr = ""
        sSecondCurr = ""
        sContributor = ""
        sSpotForwardRateCode = ""

        While (nIndex < nSymbolLen) AndAlso eState <> enuForexSymbolState.enuEndOfSymbol
            Select Case eState
                Case enuForexSymbolState.enuFirstCurrency
                    If nIndex = nSymbolLen Then
                        Return False
                    End If
                    If Not Char.IsLetter(sOTSymbol(nIndex)) Then
                        Return False
                    End If
                    sFirstCurr = sFirstCurr & sOTSymbol(nIndex)
                    nLen += 1
                    nIndex += 1
                    If nLen = 3 Then
                        nLen = 0
                        eState = enuForexSymbolState.enuSecondCurrency
                    End If

                Case enuForexSymbolState.enuSecondCurrency
                    If nIndex = nSymbolLen Then Exit Select
                    ' A second currency cut short by a non-letter fails the parse. If the string
                    ' simply ends, the letters read so far are kept. "EUR@X" has no second
                    ' currency, so the caller puts the default reference currency first.
                    If Not Char.IsLetter(sOTSymbol(nIndex)) Then
                        If nLen = 0 Then
                            eState = enuForexSymbolState.enuContributorSeparator
                        Else
                            Return False
                        End If
                        Exit Select
                    End If
                    sSecondCurr = sSecondCurr & sOTSymbol(nIndex)
                    nLen += 1
                    nIndex += 1
                    If nLen = 3 Then
                        nLen = 0
                        eState = enuForexSymbolState.enuContributorSeparator
                    End If

                Case enuForexSymbolState.enuContributorSeparator
                    ' Without "@" the contributor is skipped and the next character is checked as
                    ' the rate separator.
                    If sOTSymbol(nIndex) = "@"c Then
                        nIndex += 1
                        eState = enuForexSymbolState.enuContributor
                    Else
                        eState = enuForexSymbolState.enuForwardRateSeparator
                    End If

                Case enuForexSymbolState.enuContributor
                    If nIndex = nSymbolLen Then Exit Select
                    ' nLen carries over from the second-currency state, where it is always reset
                    ' to zero before reaching here.
                    If nLen >= 31 Then Return False
                    If Not Char.IsLetterOrDigit(sOTSymbol(nIndex)) Then
                        nLen = 0
                        eState = enuForexSymbolState.enuForwardRateSeparator
                        Exit Select
                    End If
                    sContributor = sContributor & CStr(sOTSymbol(nIndex))
                    nLen += 1
                    nIndex += 1

                Case enuForexSymbolState.enuForwardRateSeparator
                    If Char.IsWhiteSpace(sOTSymbol(nIndex)) Then        ' have rate selector
                        nIndex += 1
                        eState = enuForexSymbolState.enuForwardRate
                    Else
                        eState = enuForexSymbolState.enuEndOfSymbol
                    End If

                Case enuForexSymbolState.enuForwardRate
                    If nIndex = nSymbolLen Then Exit Select
                    If nLen >= 31 Then Return False
                    If Not Char.IsLetterOrDigit(sOTSymbol(nIndex)) Then
                        eState = enuForexSymbolState.enuEndOfSymbol
                        Exit Select
                    End If
                    sSpotForwardRateCode = sSpotForwardRateCode & sOTSymbol(nIndex)
                    nLen += 1
                    nIndex += 1

                Case enuForexSymbolState.enuEndOfSymbol

            End Select
        End While
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Builds vendor Forex symbol using supplied parameters:
    ''' </summary>
    ''' <param name="sVendorformat"> Format string, for example for BGN "%B%S%C %F" </param>
    ''' <param name="sCurrBase">Currency base</param>
    ''' <param name="sContributor">Principal Contributor code</param>
    ''' <param name="sContributorSeparator">Persistent separator, typically blank for BGN</param>
    ''' <param name="sSpotForwardRateCode">Rate Selector ("Time Zone" in BGS) </param>
    ''' <param name="sSpotIndicator">Vendor specific spot indicator </param>
    ''' <param name="sDefaultContributor">Vendor specific default contributor code </param>
    ''' <param name="sVendorSymbol">(returned) Vendor specific symbol </param>
    ''' <returns>Returns true if it build Vendor Forex Symbol successfully</returns>
    ''' --------------------------------------------------------------------------------------
    Protected Function BuildVendorForexSymbol(sVendorformat As String, sCurrBase As String, sContributor As String, sContributorSeparator As String,
                                              sSpotForwardRateCode As String, sSpotIndicator As String, sDefaultContributor As String,
                                              ByRef sVendorSymbol As String) As Boolean

        ' if contributor is blank, fill it as sDefaultContributor
        ' if Spot request is blank, fill it as sSpotIndicator 
        ' Rate Code overrides the sSpotIndicator.
        Dim bContributor As Boolean
        Dim sFormat As String

        ' The length limit is checked before the default contributor and spot indicator are filled
        ' in, so those defaults are not counted.
        If sCurrBase.Length + sContributor.Length + sSpotForwardRateCode.Length + 4 > 32 Then Return False
        If sContributor.Length = 0 Then sContributor = sDefaultContributor
        If sSpotForwardRateCode.Length = 0 Then sSpotForwardRateCode = sSpotIndicator

        'Vendosymbol formatting started
        sVendorSymbol = sVendorformat
        ' Only the format is upper-cased, so lower-case placeholders are accepted and any literal
        ' text in the format comes out upper case. Inserted values keep their own case.
        sFormat = sVendorSymbol.ToUpper
        If sFormat.IndexOf("%B") >= 0 Then
            sFormat = sFormat.Replace("%B", sCurrBase)
        Else
            Return False
        End If

        bContributor = False
        ' %C is filled before %S because the contributor separator is written only when a
        ' contributor, or the default one, is actually present.
        If sFormat.IndexOf("%C") >= 0 Then
            If sContributor.Length > 0 Then
                sFormat = sFormat.Replace("%C", sContributor)
                bContributor = True
            Else
                sFormat = sFormat.Replace("%C", "")
            End If
        End If

        If sFormat.IndexOf("%S") >= 0 Then
            If bContributor Then
                sFormat = sFormat.Replace("%S", sContributorSeparator)
            Else
                sFormat = sFormat.Replace("%S", "")
            End If
        End If

        If sFormat.IndexOf("%F") >= 0 Then
            If sSpotForwardRateCode.Length > 0 Then
                sFormat = sFormat.Replace("%F", sSpotForwardRateCode)
            Else
                sFormat = sFormat.Replace("%F", "")
            End If
        End If

        ' Removes the trailing space a format such as "%B%S%C %F" leaves when there is no rate
        ' code. With base "EURUSD", contributor "D1", separator " " and spot indicator "SP" the
        ' result is "EURUSD D1 SP".
        sFormat = sFormat.TrimEnd()
        sVendorSymbol = sFormat
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Analyses given symbol per symbol format.
    ''' </summary>
    ''' <param name="sFormat">(I) vendor format for forex</param>
    ''' <param name="sCurrencySeparator">(I) currency separator</param>
    ''' <param name="sContributorSeparator">(I) identify exchange- EBS,BGN,EBP</param>
    ''' <param name="sVendorSymbol">(I) symbol without base currency</param>
    ''' <param name="nSymbolLen">(I) length of the symbol along with days (CST) or without days (EST) or with codes if any</param>
    ''' <param name="sFirstCurr">(O) CST or EST part base currency</param>
    ''' <param name="sSecondCurr">(O) CST or EST part second currency</param>
    ''' <param name="sContributor">(O) CST or EST part Principal Contributor</param>
    ''' <param name="sSpotForwardRateCode">(O) CST or EST part Spot Forward Rate</param>
    ''' <param name="nBufLen">(O) Buffer length</param>
    ''' <returns>returns true if there is no currency symbol left and leaves the currency pointers recovered for this symbol</returns> 
    ''' --------------------------------------------------------------------------------------
    Protected Function ParseVendorForexSymbol(sFormat As String, sCurrencySeparator As String, sContributorSeparator As String,
                                              sVendorSymbol As String, nSymbolLen As Integer,
                                              ByRef sFirstCurr As String, ByRef sSecondCurr As String,
                                              ByRef sContributor As String, ByRef sSpotForwardRateCode As String, nBufLen As Integer) As Boolean
        Dim eState As enuForexSymbolState = enuForexSymbolState.enuNone
        Dim nIndex As Integer = 0, i As Integer = 0, j As Integer = 0
        Dim nFormatLen As Integer

        If nSymbolLen < 3 Then Return False

        nFormatLen = sFormat.Length
        sFirstCurr = ""
        sSecondCurr = ""
        sContributor = ""
        sSpotForwardRateCode = ""
        ' Allows i to equal nFormatLen so a state entered by the last placeholder can still run.
        ' The loop also stops as soon as the symbol is used up.
        While i <= nFormatLen AndAlso j < nSymbolLen AndAlso eState <> enuForexSymbolState.enuEndOfSymbol
            Select Case eState
                Case enuForexSymbolState.enuNone
                    ' Once the format runs out, any remaining symbol text is ignored and the parse
                    ' still succeeds.
                    If i >= nFormatLen AndAlso j < nSymbolLen Then Return True
                    If sFormat(i) = "%"c Then
                        i += 1
                        If i >= nFormatLen Then Return False
                        Select Case Char.ToUpper(sFormat(i))
                            Case "B"c
                                eState = enuForexSymbolState.enuFirstCurrency
                                i += 1
                            Case "S"c
                                eState = enuForexSymbolState.enuContributorSeparator
                                i += 1
                            Case "C"c
                                eState = enuForexSymbolState.enuContributor
                                i += 1
                            Case "F"c
                                eState = enuForexSymbolState.enuForwardRate
                                i += 1
                            ' %D and %E are recognised but parse nothing. The letter itself is
                            ' then skipped as a literal on the next pass.
                            Case "D"c
                                ' not supported
                            Case "E"c
                                ' not supported
                        End Select
                        Exit Select
                    End If
                    ' A literal character in the format advances only the format position and
                    ' consumes nothing from the symbol.
                    i += 1
                Case enuForexSymbolState.enuFirstCurrency
                    If j = nSymbolLen Then Return False
                    If Not Char.IsLetter(sVendorSymbol(j)) Then Return False
                    sFirstCurr = sFirstCurr & sVendorSymbol(j)
                    nIndex += 1
                    j += 1
                    If nIndex = 3 Then
                        nIndex = 0
                        eState = enuForexSymbolState.enuCurrencySeparator
                    End If

                Case enuForexSymbolState.enuCurrencySeparator
                    If j = nSymbolLen Then Exit Select
                    ' A symbol character is compared with the whole separator string, so only a
                    ' one-character separator can match. When a separator is configured but
                    ' missing from the symbol, the second currency is left empty.
                    If sCurrencySeparator.Length > 0 Then
                        If sVendorSymbol(j) = sCurrencySeparator Then
                            j += 1
                            eState = enuForexSymbolState.enuSecondCurrency
                        Else
                            eState = enuForexSymbolState.enuNone
                        End If
                    Else
                        eState = enuForexSymbolState.enuSecondCurrency
                    End If

                Case enuForexSymbolState.enuSecondCurrency
                    If j = nSymbolLen Then Exit Select
                    If Not Char.IsLetter(sVendorSymbol(j)) Then
                        If nIndex = 0 Then
                            eState = enuForexSymbolState.enuNone
                        Else
                            Return False
                        End If
                        Exit Select
                    End If
                    sSecondCurr = sSecondCurr & sVendorSymbol(j)
                    nIndex += 1
                    j += 1
                    If nIndex = 3 Then
                        nIndex = 0
                        eState = enuForexSymbolState.enuNone
                    End If

                Case enuForexSymbolState.enuContributorSeparator
                    If j = nSymbolLen Then Exit Select
                    If sVendorSymbol(j) = sContributorSeparator Then
                        j += 1
                        eState = enuForexSymbolState.enuContributor
                    Else
                        eState = enuForexSymbolState.enuNone
                    End If

                Case enuForexSymbolState.enuContributor
                    If j = nSymbolLen Then Exit Select
                    ' Contributor and rate code are capped at 31 characters, matching the
                    ' 32-character limit in BuildVendorForexSymbol.
                    If nIndex >= 31 Then Return False
                    If Not Char.IsLetterOrDigit(sVendorSymbol(j)) Then
                        nIndex = 0
                        eState = enuForexSymbolState.enuNone
                        Exit Select
                    End If
                    sContributor = sContributor & sVendorSymbol(j)
                    nIndex += 1
                    j += 1
                    ' With no contributor separator, a contributor that starts the symbol is
                    ' exactly one character, and parsing moves straight on to the first currency.
                    ' With "%C%B%F", "BEURUSD" gives contributor "B", "EUR" and "USD".
                    If sContributorSeparator.Length = 0 AndAlso j = 1 Then
                        nIndex = 0
                        eState = enuForexSymbolState.enuFirstCurrency
                    End If

                Case enuForexSymbolState.enuForwardRate
                    If j = nSymbolLen Then Exit Select
                    If nIndex >= 31 Then Return False
                    ' Whitespace inside the rate field is skipped, not treated as its end.
                    If Char.IsWhiteSpace(sVendorSymbol(j)) Then
                        j += 1
                        Exit Select
                    End If
                    If Not Char.IsLetterOrDigit(sVendorSymbol(j)) Then
                        eState = enuForexSymbolState.enuNone
                        Exit Select
                    End If
                    sSpotForwardRateCode = sSpotForwardRateCode & sVendorSymbol(j)
                    nIndex += 1
                    j += 1

                Case enuForexSymbolState.enuEndOfSymbol

            End Select
        End While
        Return True

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    '''  Analyses given symbol per symbol format and retrieves Month,Year and Base.
    ''' </summary>
    ''' <param name="sVendorFormat">(I) Future format in vendor specific format, for example   "%Y2%M" for CSI. "[%y2%M(2)]"</param>
    ''' <param name="sVendorSymbol">(I) Vendor specific symbol</param>
    ''' <param name="sMonth">(O) delivery month</param>
    ''' <param name="sYear">(O) delivery year</param>
    ''' <param name="sBase">(O) Future Base symbol</param>
    ''' <returns>Returns true if it could retrieve the information successfully, otherwise returns false</returns>
    ''' --------------------------------------------------------------------------------------
    Protected Function DetermineMonthYearBase(sVendorFormat As String, sVendorSymbol As String, ByRef sMonth As String, ByRef sYear As String, ByRef sBase As String) As Boolean
        Dim sFormat As String
        Dim arrstrFutFormat As String()
        Dim sTok As String
        Dim i As Integer
        Dim bBase As Boolean
        Dim nType As Integer
        Dim sSymbol As String = sVendorSymbol
        Dim nIndex As Integer
        sMonth = ""
        sYear = ""
        sFormat = sVendorFormat
        arrstrFutFormat = sFormat.Split(","c)
        If arrstrFutFormat Is Nothing OrElse arrstrFutFormat.Length = 0 Then
            Return False
        End If
        '---------------- first compare from left to right up to base -------------------------
        For i = 0 To arrstrFutFormat.Length - 1
            If bBase Then Exit For
            If sSymbol.Length < 1 Then        ' this is not right info on file
                Return False
            End If

            sTok = arrstrFutFormat(i).Trim.Substring(1, arrstrFutFormat(i).Trim.Length - 2).ToLower()
            Select Case sTok(0)
                Case "b"c        'Future base
                    bBase = True
                    Continue For

                Case "y"c
                    nType = CInt(sTok(1).ToString())
                    ' A four-digit year skips three characters and takes the fourth, and a
                    ' two-digit year skips one and takes the second. Either way only the last
                    ' digit is read.
                    If nType = 4 Then        ' 4 - symbol year
                        If sSymbol.Length < 4 Then        ' this is not right info on file
                            Return False
                        End If
                        nIndex += 3
                    ElseIf nType = 2 Then
                        If sSymbol.Length < 2 Then ' this is not right info on file
                            Return False
                        End If
                        nIndex += 1
                    End If
                    sYear &= sSymbol(nIndex)
                    nIndex += 1
                    Continue For

                Case "m"c
                    sMonth &= sSymbol(nIndex)
                    nIndex += 1
                    Continue For

                Case "s"c
                    Continue For

            End Select
            ' Only literal tokens before the base advance one position here. The year and month
            ' cases advance themselves and skip this line through Continue For.
            nIndex += 1

        Next


        '---------------- then compare from right to left (start with year) -------------------------
        sSymbol = sSymbol.Substring(nIndex)
        bBase = False

        ' The whole format string is reversed, so each token is read backwards: "[Y2]" becomes
        ' "2y" and "[MN]" becomes "nm". That is why the cases below switch on the digit or on "n",
        ' not on "y".
        Dim charsFormat As Char() = sVendorFormat.ToCharArray()
        Array.Reverse(charsFormat)
        sFormat = New String(charsFormat)
        If sFormat.Length = 0 Then
            Return False
        End If
        Dim sCode As String
        arrstrFutFormat = sFormat.Split(","c)
        For i = 0 To arrstrFutFormat.Length - 1
            ' Each token must have at least one character between its brackets. The outer two
            ' characters are dropped without being checked.
            sTok = arrstrFutFormat(i).Trim().Substring(1, arrstrFutFormat(i).Trim.Length - 2).ToLower()
            If sTok.Length = 0 OrElse bBase Then Exit For
            If sSymbol.Length < 1 Then        ' this is not right info on file
                Return False
            End If

            Select Case sTok(0)
                Case "b"c        'Future base ( should be at very beginning)
                    bBase = True
                    Continue For

                ' Only the last digit of the year is kept for every year width. With "[Y4]" the
                ' four year characters are removed but only the final digit goes into sYear.
                Case "1"c        ' one digit based fields
                    If sTok(1) = "y"c Then
                        sYear &= sSymbol(sSymbol.Length - 1)
                        sSymbol = sSymbol.Substring(0, sSymbol.Length - 1)
                    End If
                    Continue For

                Case "2"c        ' two digit based field
                    If sTok(1) = "y"c Then
                        If sSymbol.Length <= 2 Then        ' this is not right info on file
                            Return False
                        End If
                        sYear &= sSymbol.Substring(sSymbol.Length - 1, 1)
                        sSymbol = sSymbol.Substring(0, sSymbol.Length - 2)
                    End If
                    Continue For

                Case "4"c        ' four digit based filed
                    If sTok(1) = "y"c Then
                        If sSymbol.Length <= 4 Then        ' this is not right info on file
                            Return False
                        End If
                        sYear &= sSymbol.Substring(sSymbol.Length - 1, 1)
                        sSymbol = sSymbol.Substring(0, sSymbol.Length - 4)
                    End If
                    Continue For

                ' A two-digit numeric month is mapped back to its letter through mcolMonths, so
                ' "12" gives "Z". This reverse lookup relies on every month value being unique.
                Case "n"c        ' numeric code figure 
                    If sSymbol.Length <= 2 Then        ' this is not right info on file
                        Return False
                    End If
                    If sTok(1) = "m"c Then
                        sCode = sSymbol.Substring(sSymbol.Length - 2, 2)
                        sSymbol = sSymbol.Substring(0, sSymbol.Length - 2)
                        sMonth &= mcolMonths.Keys(mcolMonths.IndexOfValue(sCode))
                    End If
                    Continue For

                Case "m"c        ' single char based code
                    sMonth &= sSymbol.Substring(sSymbol.Length - 1)
                    sSymbol = sSymbol.Substring(0, sSymbol.Length - 1)
                    Continue For

                Case "s"c        '  suffix
                    sSymbol = sSymbol.Substring(0, sSymbol.Length - 1)
                    Continue For

            End Select

            ' Any token not matched above is a one-character literal and drops exactly one
            ' character from the end of the symbol.
            sSymbol = sSymbol.Substring(0, sSymbol.Length - 1)

        Next
        sBase = sSymbol
        ' Succeeds only when a non-empty base remains and exactly one month character and one year
        ' character were collected.
        Return sBase.Length > 0 AndAlso sMonth.Length = 1 AndAlso sYear.Length = 1

    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    '''   Retrieves vendor specific symbol from symbol translation table
    ''' </summary>
    ''' <param name="nVendorID">(I) Vendor ID </param>
    ''' <param name="sVendorId">(I) Venfor ID </param>
    ''' <param name="sGalvevanSymbol">(I) Dalriza symbol</param>
    ''' <param name="nSymbolType">(I) enuSymbolType</param>
    ''' <param name="sVendorSymbol">(O) Vendor specific Symbol.</param>
    ''' <param name="bFoundVendorSymbol">(O)Boolean Status at found state</param>
    ''' <returns>returns true if it obtains vendorsymbol successfully.</returns>
    ''' --------------------------------------------------------------------------------------
    Protected Function GetVendorSpecificSymbolFromTranslation(nVendorID As Integer, sVendorId As String, sGalvevanSymbol As String, nSymbolType As enuSymbolType,
                                                              ByRef sVendorSymbol As String, ByRef bFoundVendorSymbol As Boolean) As Boolean
        Dim dtRows As DataRow()
        sVendorSymbol = sGalvevanSymbol

        dtRows = mdtTranslation.Select("GalvevanSymbol = '" & sGalvevanSymbol & "' AND VendorIndex = " & nVendorID &
                                       " AND SymbolType = " & nSymbolType)
        If dtRows Is Nothing OrElse dtRows.Length = 0 Then
            bFoundVendorSymbol = False
            Return True
        End If
        sVendorSymbol = dtRows(0)("VendorSymbol").ToString()
        bFoundVendorSymbol = True
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    '''   Retrieves Dalriza symbol from symbol translation table 
    ''' </summary>
    ''' <param name="nVendorID">(I) Vendor Id</param>
    ''' <param name="sVendorSymbol">(I) vendor symbol</param>
    ''' <param name="nSymbolType">(I) enuSymbolType</param>
    ''' <param name="sGalvevanSymbol">(O) Dalriza symbol </param>
    ''' <param name="bFoundGalvevanSymbol">(O) Boolean Status at not found state </param>
    ''' <returns>returns true if it obtains nirvsymbol successfully.</returns>
    ''' --------------------------------------------------------------------------------------
    Protected Function GetDalrizaSpecificSymbolFromTranslation(nVendorID As Integer, sVendorSymbol As String, nSymbolType As enuSymbolType,
                                                               ByRef sGalvevanSymbol As String, ByRef bFoundGalvevanSymbol As Boolean) As Boolean
        Dim dtRows As DataRow()

        bFoundGalvevanSymbol = False
        sGalvevanSymbol = sVendorSymbol

        dtRows = mdtTranslation.Select("VendorSymbol = '" & sVendorSymbol & "' AND VendorIndex = " & nVendorID &
                                       " AND SymbolType = " & nSymbolType)
        If dtRows Is Nothing OrElse dtRows.Length = 0 Then
            bFoundGalvevanSymbol = False
            Return True
        End If
        sGalvevanSymbol = dtRows(0)("GalvevanSymbol").ToString()
        bFoundGalvevanSymbol = True
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    '''  Retrieves Dalriza symbol from symbol translation table
    ''' </summary>
    ''' <param name="nVendorID">(I) Vendor ID </param>
    ''' <param name="sVendorSymbol">(I) vendor symbol</param>
    ''' <param name="nSymbolType">(I) enuSymbolType</param>
    ''' <param name="asGalvevanSymbol">(O) Dalriza symbol </param>
    ''' <param name="bFoundGalvevanSymbol">(O) Boolean Status at not found state </param>
    ''' <returns>returns true if it obtains nirvsymbol successfully.</returns>
    ''' --------------------------------------------------------------------------------------
    Public Function GetDalrizaSpecificSymbolFromTranslation(nVendorID As Integer, sVendorSymbol As String, nSymbolType As enuSymbolType,
                                                            ByRef asGalvevanSymbol As String(), ByRef bFoundGalvevanSymbol As Boolean) As Boolean
        ' Returns every matching row. When there is none it returns a one-element array holding
        ' the vendor symbol.
        Dim dtRows As DataRow()
        Dim i As Integer

        bFoundGalvevanSymbol = False
        dtRows = mdtTranslation.Select("VendorSymbol = '" & sVendorSymbol & "' AND VendorIndex = " & nVendorID &
                                       " AND SymbolType = " & nSymbolType)
        If dtRows Is Nothing OrElse dtRows.Length = 0 Then
            ReDim asGalvevanSymbol(0)
            asGalvevanSymbol(0) = sVendorSymbol
            bFoundGalvevanSymbol = False
            Return True
        End If
        ReDim asGalvevanSymbol(dtRows.Length - 1)
        For i = 0 To dtRows.Length - 1
            asGalvevanSymbol(i) = dtRows(i)("GalvevanSymbol").ToString()
        Next
        bFoundGalvevanSymbol = True
        Return True
    End Function

    ''' -----------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Get prefix/suffix from  given vendor format string. 
    ''' </summary>
    ''' <param name="sVendorFormat">(I) vendor format.</param>
    ''' <param name="bPrefix">(I) prefix.</param>
    ''' <param name="bFound">(O) Boolean status of found.</param>
    ''' <returns>returns prefix/suffix if found.</returns>
    ''' -------------------------------------------------------------------------------------------------------------------
    Protected Function GetPrefixSuffix(sVendorFormat As String, bPrefix As Boolean, ByRef bFound As Boolean) As String
        ' The marker is the three characters "%B%". The suffix starts after all three.
        Dim nPos As Integer
        nPos = sVendorFormat.IndexOf("%B%")
        If nPos < 0 Then
            bFound = False
            Return ""
        End If
        Dim sPrefixSuffix As String
        If bPrefix Then
            sPrefixSuffix = sVendorFormat.Substring(0, nPos)
        Else
            sPrefixSuffix = sVendorFormat.Substring(nPos + 3)
        End If
        bFound = True
        Return sPrefixSuffix
    End Function

    ''' -------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns data from  one of the tables
    ''' </summary>
    ''' <param name="sTable">(I) table Name</param>
    ''' <param name="asCodes">(O) codes list</param>
    ''' <param name="asDescription">(O) descriptions list</param>
    ''' <param name="nNumRec">(O) num records</param>
    ''' <returns>returns true if able to get the data of table successfully</returns>
    ''' --------------------------------------------------------------------------------------------------------------
    Protected Function GetTableData(sTable As String, ByRef asCodes As String(), ByRef asDescription As String(), ByRef nNumRec As Integer) As Boolean
        ' Reads the table from the database on each call, not from memory. Only the first two
        ' columns are used, as code and description.
        Dim dt As DataTable
        Dim dtRows As DataRowCollection
        Dim i As Integer

        dt = moConn.GetDataTable("SELECT * FROM " & sTable, "TableData")
        dtRows = dt.Rows
        If dtRows Is Nothing OrElse dtRows.Count = 0 Then Return False

        ' ReDim n gives n + 1 slots, so the last one stays Nothing. nNumRec holds the real count.
        ReDim asCodes(dtRows.Count)
        ReDim asDescription(dtRows.Count)
        For i = 0 To dtRows.Count - 1
            asCodes(i) = dtRows(i).Item(0).ToString
            asDescription(i) = dtRows(i).Item(1).ToString
        Next
        nNumRec = dtRows.Count
        Return True
    End Function

    ''' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves Country/Exchange specific symbols.
    ''' </summary>
    ''' <param name="nVendorID">(I) venodor ID </param>
    ''' <param name="sOTSymbol">(I) Internal symbol </param>
    ''' <param name="sCountry">(I) security's country code</param>
    ''' <param name="sExchange">(I) security's exchange code</param>
    ''' <param name="nType">(I) symbol Type enuSymbolType</param>
    ''' <param name="sCountrySymbol">(O) Country specific symbol </param>
    ''' <returns>Returns false if it can not handle given symbol type per Prefix/Suffix/Replacement</returns>
    ''' --------------------------------------------------------------------------------------
    Public Function CountrySpecificSymbols(nVendorID As Integer, sOTSymbol As String, sCountry As String, sExchange As String,
                                           nType As enuSymbolType, ByRef sCountrySymbol As String) As Boolean
        Dim sFilter As String
        Dim sPrefix, sSuffix, sReplacement As String
        Dim dtRows As DataRow()
        Dim bNeedCalculation As Boolean = True
        Dim sPrefSuffSymbol As String
        Dim sArray As String()

        ' A row matches on its exact exchange or on "*". Only the first row returned is used.
        sFilter = "VendorID = " & nVendorID & " AND CountryCode = '" & sCountry & "' AND Exchange IN ('*','" & SQLFixup(sExchange) &
                   "') AND SymbolType = " & nType
        sCountrySymbol = sOTSymbol
        dtRows = mdtCountrySymbols.Select(sFilter)
        If dtRows Is Nothing OrElse dtRows.Length = 0 Then Return True

        sPrefix = dtRows(0)("Prefix").ToString
        sSuffix = dtRows(0)("Suffix").ToString
        sReplacement = dtRows(0)("Replacement").ToString
        sPrefSuffSymbol = sOTSymbol

        ' If the symbol already contains the prefix, everything up to and including it is stripped
        ' and no rebuild is needed. An empty prefix also needs no rebuild unless the suffix rule
        ' below asks for one.
        If sPrefix.Length > 0 Then
            If sOTSymbol.IndexOf(sPrefix) > -1 Then
                bNeedCalculation = False
                sPrefSuffSymbol = sOTSymbol.Substring(sOTSymbol.IndexOf(sPrefix) + sPrefix.Length)
            End If
        Else
            bNeedCalculation = False
        End If

        ' If the symbol already contains the suffix it is cut off there. If the suffix is absent a
        ' rebuild is needed, except for REUTERSXENIT_ID on NYSE, where symbols of up to three
        ' characters, or four characters ending in "a", "b" or "c", stay as they are.
        If sSuffix.Length > 0 Then
            If sOTSymbol.IndexOf(sSuffix) > -1 Then
                bNeedCalculation = bNeedCalculation And False
                sPrefSuffSymbol = sPrefSuffSymbol.Substring(0, sPrefSuffSymbol.IndexOf(sSuffix))
            Else
                If nVendorID = REUTERSXENIT_ID Then
                    If String.Compare(sExchange, "NYSE", ignorecase:=True) = 0 Then
                        If (sOTSymbol.Length > 3) Then
                            If (sOTSymbol.Length = 4) AndAlso (sOTSymbol.EndsWith("a") OrElse sOTSymbol.EndsWith("b") OrElse sOTSymbol.EndsWith("c")) Then
                                bNeedCalculation = False
                            Else
                                bNeedCalculation = True
                            End If
                        Else
                            bNeedCalculation = False
                        End If
                    Else
                        bNeedCalculation = True
                    End If
                Else
                    bNeedCalculation = True
                End If
            End If
        End If

        ' With suffix ".L" and no prefix, "VOD" becomes "VOD.L", while "VOD.L" is returned
        ' unchanged.
        If bNeedCalculation Then
            sCountrySymbol = sPrefix & sPrefSuffSymbol & sSuffix
        End If

        If sReplacement.Length > 0 Then
            sArray = sReplacement.Split("|"c)
            ' Replacement must be "old|new". It is applied after the prefix and suffix step.
            sCountrySymbol = sCountrySymbol.Replace(sArray(0), sArray(1))
        End If
        Return True
    End Function

    ''' -------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves vendor name by ID or vendor ID by name.
    ''' </summary>
    ''' <param name="bGetName">(I) boolean value</param>
    ''' <param name="sVendorName">(O) string vendor name</param>
    ''' <param name="nVendorID">(I/O) integer vendor id</param>
    ''' -----------------------------------------------------------------------------------------------------------------
    Public Sub GetVendorIDAndName(bGetName As Boolean, ByRef sVendorName As String, ByRef nVendorID As Integer)
        ' Column 0 is the ID and column 1 the name. When nothing matches, the ByRef value is left
        ' as it was.
        Dim dtRows As DataRow()

        If bGetName Then
            dtRows = mdtVendorsList.Select("VendorID = " & nVendorID)
            If dtRows Is Nothing OrElse dtRows.Length = 0 Then Return
            sVendorName = dtRows(0)(1).ToString()
        Else
            dtRows = mdtVendorsList.Select("VendorName = '" & sVendorName & "'")
            If dtRows Is Nothing OrElse dtRows.Length = 0 Then Return
            nVendorID = CInt(dtRows(0)(0))
        End If
    End Sub

#Region " Private Methods"


    ''' <summary>
    ''' Determines contract year based on current date and given 1 digit year 
    ''' </summary>
    ''' <param name="n1DigitYear">1 digit year</param>
    ''' <returns>4 digit year</returns>
    Private Function GetContractYear(n1DigitYear As Integer) As Integer
        Dim dExpiration As Date
        Dim dNow As Date = Now
        Dim dFirst As Date = dNow.AddYears(-1)
        Dim dLast As Date = dNow.AddYears(8)

        dExpiration = Date.MinValue

        While Not dFirst > dLast
            If dFirst.Year Mod 10 = n1DigitYear Then
                dExpiration = dFirst
                Exit While
            End If
            dFirst = dFirst.AddYears(1)
        End While
        If dExpiration = Date.MinValue Then dExpiration = dNow
        Return dExpiration.Year
    End Function

    ''' ----------------------------------------------------------------------------------
    ''' <summary>    
    ''' Builds option symbol in Reuters Xenith format.
    ''' </summary>
    ''' <param name="bCall">Option type, true for call, false for put</param>
    ''' <param name="sOptionRoot">Option Root</param>
    ''' <param name="dExpirationDate">Expiration date</param>
    ''' <param name="fStrikePrice">Strike price</param>
    ''' <returns>Returns Reuters specific option symbol </returns>
    Private Function BuildOptionSymbolReutersXenith(bCall As Boolean, sOptionRoot As String, dExpirationDate As Date, fStrikePrice As Single) As String
        Static s_sCalls() As String = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L"}
        Static s_sPuts() As String = {"M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X"}
        Dim sMonthCode As String
        Dim sStrike As String

        sMonthCode = If(bCall, s_sCalls(dExpirationDate.Month - 1), s_sPuts(dExpirationDate.Month - 1))
        sStrike = String.Format("{0:000.00}", fStrikePrice).Replace(".", String.Empty)

        Return "/" & sOptionRoot & sMonthCode & String.Format("{0:00}{1:00}", dExpirationDate.Day, dExpirationDate.Year - 2000) & sStrike & ".U"

    End Function

#End Region

#End Region

End Class
