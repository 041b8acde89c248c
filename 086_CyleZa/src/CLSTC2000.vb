' Exposes a vendor charting package as a read-only ICyleZa data source that reports chart lists,
' list members, symbol details and daily price bars, and raises errors for saving, deleting a
' symbol and path validation. Initialize lazily creates a stocks COM object and a funds COM object
' and loads a symbol translation database, and most interface methods call it first; it returns at
' once while mbInitialized is set. LoadData translates the symbol, then GetStockData or
' GetFundData copies newest-first vendor arrays into 1-based buffers, and ConvertData reverses
' them into 0-based oldest-first output. A failure inside either fetch clears both objects and the
' flag, so the next call creates them again.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.modMain
Imports CallaRo.modOTError
Imports PelviLix.modAppUtils
Imports PelviLix.modDBUtils
Imports DorteZo.CVendorsUtils
Imports dao
Imports DorteZo

<ComClass("D193E2E7-D707-4BFF-A3E3-3918D04F3E73", "B77B9B6B-B7F9-42A2-864F-02AAC57961A8")>
Partial Public Class CLSTC2000
	Implements ICyleZa

	''' <summary>
	''' Read-only ICyleZa source backed by two late-bound vendor COM objects, one for stocks and
	''' one for funds, created from these ProgIDs.
	''' </summary>
	Private Const PROGID_TC2000STOCKS As String = "TC2000Dev.cTC2000"
	Private Const PROGID_TC2000FUNDS As String = "TC2000DevFunds.cTC2000"
	''' <summary>
	''' File name of the translation database; Initialize joins VENDORSDATABASE to gsPath, or to
	''' UserAppPath when gsPath is empty, and checks that the file exists before loading it.
	''' </summary>
	Private Const VENDORSDATABASENAME As String = "Vendors.otd"
	Private Const VENDORSDATABASE As String = "\Dlls\" & VENDORSDATABASENAME
	''' <summary>
	''' Reported as the vendor name and as the FullPath result, and passed together with VENDORID to
	''' every translation lookup.
	''' </summary>
	Private Const VENDORIDNAME As String = "TC2000"
	Private Const VENDORID As Integer = 9

	Private Const DATA_FIRST_INDEX As Short = 1

	''' <summary>
	''' Serves stocks and options, and every LoadData request whose symbol type is not a market
	''' index; its presence alone decides whether Initialize succeeds.
	''' </summary>
	Private moStocks As Object
	''' <summary>
	''' Serves market indexes in LoadData and IsInstalled, and is the fallback source for lists,
	''' list members and symbol info; it may stay Nothing while the stocks object exists.
	''' </summary>
	Private moFunds As Object
	''' <summary>
	''' Set once the stocks object is created; cleared by Terminate and by both data-fetch error
	''' handlers, which makes the next Initialize create the objects again.
	''' </summary>
	Private mbInitialized As Boolean

	''' <summary>
	''' Stays Nothing when the database file is missing, and VendorSymbol then returns symbols
	''' unchanged.
	''' </summary>
	Private moTranslation As DorteZo.CVendorsUtils

	Private Declare Function GPPI Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal sSection As String, ByVal sItem As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer

	''' <summary>
	''' Does nothing; objects are created lazily by the public Initialize when a method first needs
	''' them.
	''' </summary>
	Private Sub ICyleZa_Initialize() Implements CallaRo.ICyleZa.Initialize

	End Sub

	''' <summary>
	''' Disposes the translation helper before dropping it, then releases both vendor objects and
	''' clears the flag, so a later call starts from scratch.
	''' </summary>
	Public Sub ICyleZa_Terminate() Implements CallaRo.ICyleZa.Terminate

		If Not moTranslation Is Nothing Then
			moTranslation.Dispose()
		End If
		moTranslation = Nothing

		moStocks = Nothing
		moFunds = Nothing
		mbInitialized = False
	End Sub

	''' <summary>
	''' Does nothing; every query goes straight to the vendor objects, so there is no cached state
	''' to refresh.
	''' </summary>
	Private Sub ICyleZa_Refresh(ByVal nSymbolType As CallaRo.enuSymbolType) Implements CallaRo.ICyleZa.Refresh

	End Sub

	''' <summary>
	''' Safe to call repeatedly: after the first success it only returns True. A status message is
	''' shown while the COM objects start, because creating them can take a while.
	''' </summary>
	Public Function Initialize() As Boolean
		If mbInitialized Then
			Initialize = True
			Exit Function
		End If

		If Not goProcess Is Nothing Then
			goProcess.ProcessMajor = "Waiting on TC2000 to initialize ..."
		End If

		' Late binding so we don't require TC in the toolchest DLL space.
		moStocks = SafeCreateObject(PROGID_TC2000STOCKS)
		moFunds = SafeCreateObject(PROGID_TC2000FUNDS)

		' Success depends only on the stocks object; a missing funds object still leaves the
		' source initialized.
		If Not (moStocks Is Nothing) Then
			mbInitialized = True
			If moTranslation Is Nothing Then
				moTranslation = CVendorsUtils.GetInstance()
				Dim sTemp As String
				If gsPath = "" Then
					sTemp = UserAppPath & "\" & VENDORSDATABASE
				Else
					sTemp = gsPath & VENDORSDATABASE
				End If

				' Dir returns an empty string when the file does not exist, which is the case that
				' raises the error below.
				If Len(Dir(sTemp, FileAttribute.Normal)) > 0 Then
					moTranslation.InitDatabase(sTemp)
				Else
					moTranslation = Nothing
					' mbInitialized is already True at this point, so later calls return True
					' without retrying the database and symbols pass through untranslated.
					Err.Raise(-1, "CLSTC2000.Initialize", "Vendors translation database not found (" & sTemp & "). Indexes will not work!!!")
				End If
			End If
			If Not goProcess Is Nothing Then
				goProcess.ProcessMajor = ""
			End If
			Initialize = True
		Else
			Initialize = False
		End If
	End Function

	Private Sub Class_Terminate_Renamed()

		Call ICyleZa_Terminate()

	End Sub

	Private ReadOnly Property ICyleZa_VendorName() As String Implements CallaRo.ICyleZa.VendorName
		Get
			ICyleZa_VendorName = VENDORIDNAME
		End Get
	End Property

	Private ReadOnly Property ICyleZa_ReadOnly() As Boolean Implements CallaRo.ICyleZa.ReadOnly
		Get
			ICyleZa_ReadOnly = True
		End Get
	End Property

	Private ReadOnly Property ICyleZa_Directorybased() As Boolean Implements CallaRo.ICyleZa.DirectoryBased
		Get
			ICyleZa_Directorybased = False
		End Get
	End Property

	Private ReadOnly Property ICyleZa_IsInstalled(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean Implements CallaRo.ICyleZa.IsInstalled
		Get

			' The fuzzy answer only checks whether the ProgIDs are registered without creating
			' anything; the exact answer creates the objects through Initialize and checks which
			' ones exist.
			If bFuzzyAnswer Then
				Select Case nSymbolType
					Case CallaRo.enuSymbolType.OT_STOCK, CallaRo.enuSymbolType.OT_OPTION
						ICyleZa_IsInstalled = ObjectRegistered(PROGID_TC2000STOCKS)
					Case CallaRo.enuSymbolType.OT_MARKETINDEX
						ICyleZa_IsInstalled = ObjectRegistered(PROGID_TC2000FUNDS)
					Case CallaRo.enuSymbolType.OT_ALLSYMBOLS
						ICyleZa_IsInstalled = ObjectRegistered(PROGID_TC2000STOCKS) Or ObjectRegistered(PROGID_TC2000FUNDS)
					Case Else
						ICyleZa_IsInstalled = False
				End Select
			Else
				Call Initialize()

				Select Case nSymbolType
					Case CallaRo.enuSymbolType.OT_STOCK, CallaRo.enuSymbolType.OT_OPTION
						ICyleZa_IsInstalled = Not moStocks Is Nothing
					Case CallaRo.enuSymbolType.OT_MARKETINDEX
						ICyleZa_IsInstalled = Not moFunds Is Nothing
					Case CallaRo.enuSymbolType.OT_ALLSYMBOLS
						ICyleZa_IsInstalled = Not moStocks Is Nothing Or Not moFunds Is Nothing
					Case Else
						ICyleZa_IsInstalled = False
				End Select
			End If
		End Get
	End Property

	Private ReadOnly Property ICyleZa_FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short) As String Implements CallaRo.ICyleZa.FullPath
		Get
			' Returns the vendor name whatever the arguments, since this source has no files or
			' folders.
			ICyleZa_FullPath = ICyleZa_VendorName
		End Get
	End Property

	Private Function ICyleZa_ValidPath(ByVal sPath As String) As Boolean Implements CallaRo.ICyleZa.ValidPath
		' Path validation is not supported by this source and always raises an error.
		Err.Raise(-2147467263)
	End Function

	Private Sub ICyleZa_GetCountries(ByRef nNumCountries As Short, ByRef asCountries() As String) Implements CallaRo.ICyleZa.GetCountries
		' This source offers one country only.
		nNumCountries = 1
		ReDim asCountries(0)
		asCountries(0) = "US"
	End Sub

	''' <summary>
	''' Builds display names for all chart lists, stock lists first and fund lists appended, and
	''' returns their total in lNumLists. A funds-only or stocks-only symbol type skips the other
	''' object.
	''' </summary>
	Private Sub ICyleZa_GetLists(ByVal nType As CallaRo.enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements CallaRo.ICyleZa.GetLists
		Dim nNumLists As Integer
		Dim vListName As System.Array
		Dim nLastUpdate As System.Array

		Dim nCount As Integer
		Dim nCount2 As Integer

		lNumLists = 0

		If (Initialize()) Then
			If Not moStocks Is Nothing And (nType = CallaRo.enuSymbolType.OT_STOCK Or nType = CallaRo.enuSymbolType.OT_ALLSYMBOLS) Then
				If TCEnabled(moStocks) Then
					GetAllChartLists(vListName, nLastUpdate, moStocks)
					If vListName Is Nothing Then
						lNumLists = 0
					Else
						' The vendor arrays are 1-based, so UBound equals the element count.
						lNumLists = UBound(vListName, 1)
					End If
					' With no lists this is ReDim asLists(-1), which leaves an empty array rather
					' than Nothing.
					ReDim asLists(lNumLists - 1)

					For nCount2 = 0 To lNumLists - 1
						' Each name is the list-type prefix plus the vendor list name;
						' GetStocksListNumber rebuilds the same string, so these names can be
						' passed back to GetSymbols.
						asLists(CShort(nCount2)) = ListTypeName(CInt(nLastUpdate.GetValue(nCount2 + 1)), False) & vListName.GetValue(nCount2 + 1)
					Next nCount2
				End If
			End If

			If Not (moFunds) Is Nothing And (nType = CallaRo.enuSymbolType.OT_MARKETINDEX Or nType = CallaRo.enuSymbolType.OT_ALLSYMBOLS) Then
				If TCEnabled(moFunds) Then
					GetAllChartLists(vListName, nLastUpdate, moFunds)
					If vListName Is Nothing Then
						nNumLists = 0
					Else
						nNumLists = UBound(vListName, 1)
					End If
					' Preserve keeps the stock names and grows the array, e.g. 3 stock lists plus
					' 2 fund lists give indexes 0..4, with fund names written from index 3.
					ReDim Preserve asLists(lNumLists + nNumLists - 1)
					For nCount = 0 To nNumLists - 1
						asLists(CShort(lNumLists + nCount)) = ListTypeName(CInt(nLastUpdate.GetValue(nCount + 1)), True) & vListName.GetValue(nCount + 1)
					Next nCount
					lNumLists = lNumLists + nNumLists
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Resolves the display name back to a vendor list number and returns one row per member with
	''' four columns: symbol, name, start date and end date. nStep records progress so the logged
	''' error shows where a vendor call failed.
	''' </summary>
	Private Sub ICyleZa_GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As CallaRo.enuFieldType, ByRef avInfo(,) As Object) Implements CallaRo.ICyleZa.GetSymbols
		Dim varNumberArray As System.Array
		Dim varSymbolArray As System.Array
		Dim varNameArray As System.Array
		Dim varStart As System.Array
		Dim nListNumber As Integer
		Dim nCount As Integer

		Dim sDate As String
		Dim sDummy As String

		Dim nStep As Short

		Try
			nStep = 1
			lNumSymbols = 0
			If Not Initialize() Then Exit Sub

			If Not moStocks Is Nothing Then
				If TCEnabled(moStocks) Then
					nStep = 2
					nListNumber = GetStocksListNumber(sList)
					If nListNumber > 0 Then
						nStep = 3
						GetSymbolsForChartListEX(nListNumber, varSymbolArray, varNumberArray, varNameArray, varStart, sDummy, moStocks)
					End If
				End If
			End If
			nStep = 4
			' Funds are searched only when no stock list matched; nListNumber is still 0 when the
			' stocks object is missing or disabled, which also allows the funds search.
			If (Not moFunds Is Nothing And nListNumber <= 0) Then
				If TCEnabled(moFunds) Then
					nStep = 5
					nListNumber = GetFundsListNumber(sList)
					If nListNumber > 0 Then
						nStep = 6
						GetSymbolsForChartListEX(nListNumber, varSymbolArray, varNumberArray, varNameArray, varStart, sDummy, moFunds)
					End If
				End If
			End If

			nStep = 7
			If varSymbolArray Is Nothing Then
				lNumSymbols = 0
			Else
				lNumSymbols = UBound(varSymbolArray, 1)
			End If
			nStep = 8
			' An unknown list or an empty list exits here with lNumSymbols at 0 and the output
			' arrays untouched.
			If lNumSymbols <= 0 Then Exit Sub

			nNumFields = 4
			ReDim asCaption(nNumFields - 1)
			ReDim anType(nNumFields - 1)
			ReDim avInfo(lNumSymbols - 1, nNumFields - 1)

			nStep = 9

			nStep = 10
			asCaption(0) = "Symbol"
			anType(0) = CallaRo.enuFieldType.OT_TEXT
			asCaption(1) = "Name"
			anType(1) = CallaRo.enuFieldType.OT_TEXT
			asCaption(2) = "Start"
			anType(2) = CallaRo.enuFieldType.OT_DATE
			asCaption(3) = "End"
			anType(3) = CallaRo.enuFieldType.OT_DATE

			nStep = 11
			For nCount = 0 To lNumSymbols - 1
				nStep = 12
				avInfo(nCount, 0) = varSymbolArray.GetValue(nCount + 1)
				nStep = 13
				avInfo(nCount, 1) = varNameArray.GetValue(nCount + 1)
				nStep = 14
				' The vendor start date is read as a yyyymmdd digit string and rearranged to
				' month/day/year, e.g. digits 5-6 become the month and the last two the day.
				sDate = CStr(varStart.GetValue(nCount + 1))
				If Len(sDate) >= 6 Then
					avInfo(nCount, 2) = DateStringToUS(Mid(sDate, 5, 2) & "/" & Right(sDate, 2) & "/" & Left(sDate, 4))
				Else
					' Strings shorter than six characters cannot hold a full date, so the text
					' returned in the vendor call's last argument is used instead.
					avInfo(nCount, 2) = DateStringToUS(sDummy)
				End If
				nStep = 15
				' The end column always takes the text returned in the vendor call's last
				' argument.
				avInfo(nCount, 3) = DateStringToUS(sDummy)
			Next nCount

			nStep = 16
		Catch ex As Exception
			' Errors are logged and swallowed, so the caller sees whatever counts and rows were
			' filled before the failure.
			Log("CLSTC2000.ICyleZa_GetSymbols, Step=" & nStep & "; " & sDate & sDummy & ", Err=" & Err.Description)
			LogError(ex, Err.Number, Err.Description, True)
		End Try
	End Sub

	''' <summary>
	''' Looks the symbol up in the stocks object and then in the funds object, filling name,
	''' country, exchange and symbol type from the first source that reports it active.
	''' </summary>
	Private Function ICyleZa_GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As CallaRo.TypeSymbolInfo) As Boolean Implements CallaRo.ICyleZa.GetSymbolInfo
		Dim nWordenNumber As Integer

		' When initialization fails the function returns False before any field of tSymbolInfo is
		' reset.
		If Not Initialize() Then Exit Function
		' Dates and prices are reset to fixed placeholder values because neither vendor lookup
		' below supplies them.
		tSymbolInfo.dStartDate = #1/1/1970#
		tSymbolInfo.dEndDate = #1/1/1970#
		tSymbolInfo.fPrevClose = 0
		tSymbolInfo.fOpen = 0
		tSymbolInfo.fhigh = 0
		tSymbolInfo.fLow = 0
		tSymbolInfo.fClose = 0
		tSymbolInfo.fVOlume = 0
		If Not moStocks Is Nothing Then
			If TCEnabled(moStocks) Then
				nWordenNumber = WordenNumFromSymbol(sSymbol, moStocks)
				If StockIsActive(nWordenNumber, moStocks) Then
					tSymbolInfo.sName = CompanyName(nWordenNumber, moStocks)
					tSymbolInfo.sCountry = "US"
					' Exchange codes other than 1 to 3 leave sExchange as the caller passed it.
					Select Case Exchange(nWordenNumber, moStocks)
						Case 1
							tSymbolInfo.sExchange = "NYSE"
						Case 2
							tSymbolInfo.sExchange = "AMEX"
						Case 3
							tSymbolInfo.sExchange = "NASDAQ"
					End Select
					Select Case Category(nWordenNumber, moStocks)
						Case 1
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_STOCK
						Case 2
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_OPTION
						Case 3, 4, 255
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_MUTUALFUND
						Case 7
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_MARKETINDEX
						Case Else
							' Unknown categories in the stocks object are reported as stocks.
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_STOCK
					End Select
					ICyleZa_GetSymbolInfo = True
					Exit Function
				End If
			End If
		End If
		' Reached only when the stocks object is missing, disabled or does not report the symbol
		' active.
		If Not moFunds Is Nothing Then
			If TCEnabled(moFunds) Then
				nWordenNumber = WordenNumFromSymbol(sSymbol, moFunds)
				If StockIsActive(nWordenNumber, moFunds) Then
					tSymbolInfo.sName = CompanyName(nWordenNumber, moFunds)
					tSymbolInfo.sCountry = "US"
					Select Case Exchange(nWordenNumber, moFunds)
						Case 1
							tSymbolInfo.sExchange = "NYSE"
						Case 2
							tSymbolInfo.sExchange = "AMEX"
						Case 3
							tSymbolInfo.sExchange = "NASDAQ"
					End Select
					Select Case Category(nWordenNumber, moFunds)
						Case 1
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_STOCK
						Case 2
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_OPTION
						Case 3, 4, 255
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_MUTUALFUND
						Case 7
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_MARKETINDEX
						Case Else
							' Unknown categories in the funds object are reported as market
							' indexes, unlike the stocks branch.
							tSymbolInfo.nSymbolType = CallaRo.enuSymbolType.OT_MARKETINDEX
					End Select
					ICyleZa_GetSymbolInfo = True
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Maps an internal symbol to the vendor's symbol through the translation database under this
	''' vendor's ID and name; without the database the input is returned unchanged.
	''' </summary>
	Private Function ICyleZa_VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.ICyleZa.VendorSymbol
		Call Initialize()
		If Not moTranslation Is Nothing Then
			If nSymbolType = CallaRo.enuSymbolType.OT_FUTURE Then
				ICyleZa_VendorSymbol = moTranslation.VendorSymbol(VENDORID, VENDORIDNAME, sOTSymbol, sCountry, sExchange, nSymbolType)
			Else
				ICyleZa_VendorSymbol = moTranslation.VendorSymbol(VENDORID, VENDORIDNAME, sOTSymbol, sCountry, sExchange, nSymbolType)
			End If
		Else
			ICyleZa_VendorSymbol = sOTSymbol
		End If
	End Function

	'**** Interface Method - Load Data ***
	Private Function ICyleZa_LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sPath As String, ByVal nProfileMode As CallaRo.enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date, ByRef dStartDateRequested As Date) As Integer Implements CallaRo.ICyleZa.LoadData
		Dim lNumRec As Integer
		Dim nWordenNumber As Integer
		Dim afTemp() As Single
		Dim afTemp2() As Single
		Dim afTemp3() As Single
		Dim afTemp4() As Single
		Dim alTemp() As Long
		Dim alDate() As Integer

		' Intraday data is not offered, so the function returns 0 bars and leaves the output
		' arrays alone.
		If nPeriodicity = CallaRo.enuPeriodicity.PER_I Then Exit Function
		If Not Initialize() Then Exit Function

		' Lookups below use the translated symbol, and the same translated text appears in any
		' error log.
		sSymbol = ICyleZa_VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)

		' Market indexes are read from the funds object; every other symbol type, including mutual
		' funds, is read from the stocks object.
		If nSymbolType = CallaRo.enuSymbolType.OT_MARKETINDEX Then
			If Not moFunds Is Nothing Then
				If TCEnabled(moFunds) Then
					nWordenNumber = WordenNumFromSymbol(sSymbol, moFunds)
					If StockIsActive(nWordenNumber, moFunds) Then
						GetFundData(nWordenNumber, sSymbol, lMaxNumRec, dMarketDate, afTemp, afTemp2, afTemp3, afTemp4, alTemp, alDate)
						lNumRec = ConvertData(afTemp, afTemp2, afTemp3, afTemp4, alTemp, alDate, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
					End If
				End If
			End If
		Else
			If Not moStocks Is Nothing Then
				If TCEnabled(moStocks) Then
					nWordenNumber = WordenNumFromSymbol(sSymbol, moStocks)
					If StockIsActive(nWordenNumber, moStocks) Then
						GetStockData(nWordenNumber, sSymbol, lMaxNumRec, dMarketDate, afTemp, afTemp2, afTemp3, afTemp4, alTemp, alDate)
						lNumRec = ConvertData(afTemp, afTemp2, afTemp3, afTemp4, alTemp, alDate, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
					End If
				End If
			End If
		End If
		' Stays 0 when an object is missing or disabled, the symbol is inactive, or a fetch
		' failed.
		ICyleZa_LoadData = lNumRec
	End Function

	'**** GetOtherFormat ***
	Public Function GetOtherFormat(ByVal sFormatName As String) As CallaRo.ICyleZa Implements CallaRo.ICyleZa.GetOtherFormat
		' No alternative formats are offered.
		Return Nothing
	End Function

	'**** Interface Method - Save Data ***
	Private Function ICyleZa_SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As CallaRo.enuProfileMode, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsToSave As Integer, ByVal dStartDateRequested As Date) As Integer Implements CallaRo.ICyleZa.SaveData
		Err.Raise(-2147467263)
	End Function

	'**** Interface Method - Delete Symbol ***
	Private Sub ICyleZa_DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sPath As String, ByVal nProfileMode As CallaRo.enuProfileMode, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements CallaRo.ICyleZa.DeleteSymbol
		Err.Raise(-2147467263)
	End Sub

	''' <summary>
	''' Does nothing, since this source stores no data of its own.
	''' </summary>
	Private Sub ICyleZa_DeleteAllData(ByVal nProfileMode As CallaRo.enuProfileMode) Implements CallaRo.ICyleZa.DeleteAllData

	End Sub

	''' <summary>
	''' Maps a vendor list-type code to a readable prefix, with "Funds: " first for fund lists; an
	''' unknown code adds nothing, leaving only "Funds: " or an empty string.
	''' </summary>
	Private Function ListTypeName(ByVal lListType As Integer, ByVal bFunds As Boolean) As String
		Dim sType As String

		If bFunds Then sType = "Funds: "

		Select Case lListType
			Case 0
				sType = sType & "Global Lists - "
			Case 1
				sType = sType & "Chart Scans - "
			Case 2
				sType = sType & "HardDriveCharts - "
			Case 3
				sType = sType & "ChartsWithNotes - "
			Case 4
				sType = sType & "MediaGeneral Sub Industry Group Component Stocks - "
			Case 5
				sType = sType & "MediaGeneral Main Industry Group Component Stocks - "
			Case 6
				sType = sType & "Worden Brothers Industry Group Component Stocks - "
			Case 7
				sType = sType & "Manually created Chart List - "
			Case 8
				sType = sType & "Worden Brothers Maintained List - "
		End Select
		ListTypeName = sType
	End Function

	''' <summary>
	''' Returns the 1-based position of the stock list whose composed display name equals sList,
	''' compared case-insensitively, or -1 when nothing matches or no lists exist.
	''' </summary>
	Private Function GetStocksListNumber(ByVal sList As String) As Integer
		Dim varListName As System.Array
		Dim varLastUpdate As System.Array

		Dim nNumLists As Integer
		Dim nCount As Integer

		GetStocksListNumber = -1

		GetAllChartLists(varListName, varLastUpdate, moStocks)
		If varListName Is Nothing Then
			nNumLists = 0
		Else
			nNumLists = UBound(varListName, 1)
		End If

		For nCount = 0 To nNumLists - 1
			If StrComp(ListTypeName(CInt(varLastUpdate.GetValue(nCount + 1)), False) & CStr(varListName.GetValue(nCount + 1)), sList, CompareMethod.Text) = 0 Then
				GetStocksListNumber = nCount + 1
				Exit For
			End If
		Next nCount
	End Function

	''' <summary>
	''' Same search as GetStocksListNumber against the funds object, using the "Funds: " prefix, so
	''' only names produced by the fund half of GetLists match.
	''' </summary>
	Private Function GetFundsListNumber(ByVal sList As String) As Integer
		Dim varListName As System.Array
		Dim varLastUpdate As System.Array

		Dim nNumLists As Integer
		Dim nCount As Integer

		GetFundsListNumber = -1

		GetAllChartLists(varListName, varLastUpdate, moFunds)
		If varListName Is Nothing Then
			nNumLists = 0
		Else
			nNumLists = UBound(varListName, 1)
		End If

		For nCount = 0 To nNumLists - 1
			If StrComp(ListTypeName(CInt(varLastUpdate.GetValue(nCount + 1)), True) & CStr(varListName.GetValue(nCount + 1)), sList, CompareMethod.Text) = 0 Then
				GetFundsListNumber = nCount + 1
				Exit For
			End If
		Next nCount
	End Function

	''' <summary>
	''' Fetches up to lNumRec bars for one vendor index number and copies them into 1-based arrays
	''' where index 1 is the newest bar and index 0 is a zero placeholder. Errors jump to the
	''' handler below rather than reaching the caller.
	''' </summary>
	Private Sub GetStockData(ByVal lWordenNumber As Integer, ByVal sSymbol As String, ByVal lNumRec As Integer, ByVal dMarketDate As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef alVolume() As Long, ByRef alDate() As Integer)
		Dim varOpen As System.Array
		Dim varHigh As System.Array
		Dim varLow As System.Array
		Dim varClose As System.Array
		Dim varVolume As System.Array
		Dim varDate As System.Array
		Dim lDiff As Integer

		Dim nCount As Integer

		On Error GoTo errHandler

		If moStocks Is Nothing Then Exit Sub
		Call GetPrices(lWordenNumber, varOpen, varHigh, varLow, varClose, varVolume, varDate, lNumRec, moStocks)

		If varDate Is Nothing Then
			lNumRec = 0
		Else
			lNumRec = UBound(varDate, 1)
		End If
		' When the vendor returns nothing, the ByRef arrays are left as they were, and ConvertData
		' then reports 0 bars.
		If lNumRec <= 0 Then Exit Sub

		' Days from the requested market date to the newest bar, scaled by 5/7 to approximate
		' trading days; the result is rounded to an integer on assignment. For a newest bar 14
		' days past the market date, lDiff is 10.
		lDiff = DateDiff(DateInterval.Day, dMarketDate, ConvertLongVBDate(CInt(varDate.GetValue(1))), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) * 5 / 7
		' When the data runs past the market date, those extra bars are requested as well, so the
		' history still covers lNumRec bars up to the market date.
		If lDiff > 0 Then
			Call GetPrices(lWordenNumber, varOpen, varHigh, varLow, varClose, varVolume, varDate, lNumRec + lDiff, moStocks)
			If varDate Is Nothing Then lNumRec = 0 Else lNumRec = UBound(varDate, 1)
		End If

		' Arrays are sized lNumRec+1 so that indexes 1 to lNumRec hold bars in the same order as
		' the vendor arrays.
		ReDim afOpen(lNumRec)
		ReDim afHigh(lNumRec)
		ReDim afLow(lNumRec)
		ReDim afClose(lNumRec)
		ReDim alVolume(lNumRec)
		ReDim alDate(lNumRec)

		' Index zero is empty and N/U
		afOpen(0) = 0
		afHigh(0) = 0
		afLow(0) = 0
		afClose(0) = 0
		alVolume(0) = 0
		alDate(0) = 0

		' The TC data will be indexed backwards (1 is most current)
		For nCount = 1 To lNumRec
			afOpen(nCount) = CSng(varOpen.GetValue(nCount))
			afHigh(nCount) = CSng(varHigh.GetValue(nCount))
			afLow(nCount) = CSng(varLow.GetValue(nCount))
			afClose(nCount) = CSng(varClose.GetValue(nCount))
			' Stock volume is multiplied by 100; the fund copy in GetFundData stores volume
			' unscaled.
			alVolume(nCount) = CLng(varVolume.GetValue(nCount)) * 100
			alDate(nCount) = CInt(varDate.GetValue(nCount))
		Next nCount
		Exit Sub
errHandler:     '******* ERROR HANDLER *************
		' Any vendor failure drops both objects and clears mbInitialized, so the next Initialize
		' call creates them again. The error is logged and cleared, and the volume array is
		' cleared so the caller receives no bars.
		Log("Error in TC2000 stocks object. Please contact Worden Brothers for an update! Symbol: " & sSymbol & "; IndexNumber " & lWordenNumber & "; Err " & Err.Number & " " & Err.Description)
		mbInitialized = False
		moStocks = Nothing
		moFunds = Nothing
		alVolume = Nothing
		Err.Clear()
	End Sub

	''' <summary>
	''' Mirrors GetStockData against the funds object, including the extra-bar request and the
	''' 1-based newest-first layout; it differs only in leaving volume unscaled and in its log text.
	''' </summary>
	Private Sub GetFundData(ByVal lWordenNumber As Integer, ByVal sSymbol As String, ByVal lNumRec As Integer, ByVal dMarketDate As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef alVolume() As Long, ByRef alDate() As Integer)
		Dim varOpen As System.Array
		Dim varHigh As System.Array
		Dim varLow As System.Array
		Dim varClose As System.Array
		Dim varVolume As System.Array
		Dim varDate As System.Array
		Dim lDiff As Integer

		Dim nCount As Integer

		On Error GoTo errHandler

		If moFunds Is Nothing Then Exit Sub
		Call GetPrices(lWordenNumber, varOpen, varHigh, varLow, varClose, varVolume, varDate, lNumRec, moFunds)

		If varDate Is Nothing Then
			lNumRec = 0
		Else
			lNumRec = UBound(varDate, 1)
		End If
		If lNumRec <= 0 Then Exit Sub

		lDiff = DateDiff(DateInterval.Day, dMarketDate, ConvertLongVBDate(CInt(varDate.GetValue(1))), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) * 5 / 7
		If lDiff > 0 Then
			Call GetPrices(lWordenNumber, varOpen, varHigh, varLow, varClose, varVolume, varDate, lNumRec + lDiff, moFunds)
			If varDate Is Nothing Then lNumRec = 0 Else lNumRec = UBound(varDate, 1)
		End If

		ReDim afOpen(lNumRec)
		ReDim afHigh(lNumRec)
		ReDim afLow(lNumRec)
		ReDim afClose(lNumRec)
		ReDim alVolume(lNumRec)
		ReDim alDate(lNumRec)

		' Index zero is empty and N/U
		afOpen(0) = 0
		afHigh(0) = 0
		afLow(0) = 0
		afClose(0) = 0
		alVolume(0) = 0
		alDate(0) = 0

		' The TC data will be indexed backwards (1 is most current)
		For nCount = 1 To lNumRec
			afOpen(nCount) = CSng(varOpen.GetValue(nCount))
			afHigh(nCount) = CSng(varHigh.GetValue(nCount))
			afLow(nCount) = CSng(varLow.GetValue(nCount))
			afClose(nCount) = CSng(varClose.GetValue(nCount))
			alVolume(nCount) = CLng(varVolume.GetValue(nCount))
			alDate(nCount) = CInt(varDate.GetValue(nCount))
		Next nCount

		Exit Sub
errHandler:     '******* ERROR HANDLER *************
		Log("Error in TC2000 funds object. Please contact Worden Brothers for an update! Symbol: " & sSymbol & "; IndexNumber " & lWordenNumber & "; Err " & Err.Number & " " & Err.Description)
		' As in the stocks handler, both objects and the flag are cleared and volume is set to
		' Nothing, which makes ConvertData return 0.
		mbInitialized = False
		moStocks = Nothing
		moFunds = Nothing
		alVolume = Nothing
		Err.Clear()
	End Sub

	''' <summary>
	''' Turns the 1-based newest-first buffers into 0-based oldest-first output and returns the bar
	''' count; open interest is allocated but left at zero.
	''' </summary>
	Private Function ConvertData(ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef alVolume() As Long, ByRef alDate() As Integer, ByRef afOpenOut() As Single, ByRef afHighOut() As Single, ByRef afLowOut() As Single, ByRef afCloseOut() As Single, ByRef afVolumeOut() As Single, ByRef adDateOut() As Date, ByRef afOpenIntOut() As Single) As Integer
		Dim lNumRec As Integer
		Dim nCount As Integer

		' Volume being Nothing is how a failed fetch is recognised, and it yields 0 bars.
		If alVolume Is Nothing Then
			lNumRec = 0
		Else
			lNumRec = UBound(alVolume, 1)
		End If
		If lNumRec <= 0 Then
			ConvertData = 0
			Exit Function
		End If

		ReDim afOpenOut(lNumRec)
		ReDim afHighOut(lNumRec)
		ReDim afLowOut(lNumRec)
		ReDim afCloseOut(lNumRec)
		ReDim afVolumeOut(lNumRec)
		ReDim afOpenIntOut(lNumRec)
		ReDim adDateOut(lNumRec)

		For nCount = 1 To lNumRec
			' Index nCount maps to lNumRec - nCount; with 3 bars the newest (1) lands at 2 and the
			' oldest (3) at 0.
			afOpenOut(lNumRec - nCount) = afOpen(nCount)
			afHighOut(lNumRec - nCount) = afHigh(nCount)
			afLowOut(lNumRec - nCount) = afLow(nCount)
			afCloseOut(lNumRec - nCount) = afClose(nCount)
			afVolumeOut(lNumRec - nCount) = alVolume(nCount)
			adDateOut(lNumRec - nCount) = ConvertLongVBDate(alDate(nCount))
		Next nCount
		ConvertData = lNumRec
	End Function

	''' <summary>
	''' Splits a yyyymmdd integer into year, month and day and builds a Date from them.
	''' </summary>
	Private Function ConvertLongVBDate(ByVal lDate As Integer) As Date
		Dim lMonth As Short
		Dim lYear As Short
		Dim lDay As Short

		' Keeps only the last eight digits, discarding anything above the yyyymmdd part.
		lDate = lDate Mod 100000000

		' The division is floating point and CShort rounds, but the remainder after the year is at
		' most .1231, so rounding keeps the year; the month works the same way, because a day of
		' at most 31 leaves a fraction of at most .31.
		lYear = CShort(lDate / 10000)
		lMonth = CShort(lDate / 100 Mod 100)
		lDay = CShort(lDate Mod 100)
		ConvertLongVBDate = DateSerial(lYear, lMonth, lDay)
	End Function

End Class
