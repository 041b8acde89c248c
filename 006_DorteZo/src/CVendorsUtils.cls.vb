Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports CallaRo
Imports PelviLix

''' <summary>
''' Single COM-visible instance shared by callers through GetInstance; every GetInstance must be
''' paired with one ReleaseInstance, or the database stays open or closes early.
''' </summary>
<ComClass(CVendorsUtilsClassID, CVendorsUtilsInterfaceID)> _
Public Class CVendorsUtils

    Private Shared moInstance As CVendorsUtils
    Private Shared mnRefCount As Integer
    Private moVendorDB As CVendorDB
    Private mbDBInitialized As Boolean
    ''' <summary>
    ''' Empty until the first successful InitDatabase. It is kept after Dispose, so a later lookup
    ''' reopens the same file lazily through InitDBInternal.
    ''' </summary>
    Private msPath As String = String.Empty

    Public ReadOnly Property RefCount() As Integer
        Get
            Return mnRefCount
        End Get
    End Property

    Public ReadOnly Property SymbolsDBCountry() As String
        Get
            Return goTradePeriodMgr.SymbolsDBCountry
        End Get
    End Property

    Public Function GetExchangeCountry(ByVal sExchange As String) As String
        Dim sRet As String

        sRet = goTradePeriodMgr.GetExchangeCountry(sExchange)
        ' An exchange with no known country falls back to the symbols database country.
        If sRet = String.Empty Then
            sRet = goTradePeriodMgr.SymbolsDBCountry
        End If

        Return sRet
    End Function

    Public Sub InitDatabase(ByVal sDatabasePath As String)

        ' Later calls are ignored even with a different path; call Dispose first to switch
        ' databases.
        If mbDBInitialized Then
            Exit Sub
        End If

        If Not System.IO.File.Exists(sDatabasePath) Then
            Call modOTError.Log("Vendors database {0} not found, trying to use the default one...", sDatabasePath)
            ' The exception is thrown only when both the given file and the default file are
            ' missing.
            Dim sDefault As String = modAppUtils.UserAppPath & "\Database\Vendors.otd"
            If Not System.IO.File.Exists(sDefault) Then
                Call modOTError.Log("Default vendors database {0} not found.", sDefault)
                Throw New ApplicationException("Vendor translation database " & sDatabasePath & " not found and can't find the default neither.")
            End If
            Call modOTError.Log("Using default vendors database {0}.", sDefault)
            sDatabasePath = sDefault
        End If

        ' If an earlier Open threw, the flag stayed False but the object remained; release it
        ' before retrying.
        If Not moVendorDB Is Nothing Then
            moVendorDB.Dispose()
            moVendorDB = Nothing
        End If

        moVendorDB = New CVendorDB(sDatabasePath)

        If moVendorDB Is Nothing Then
            Log("Failed creating vendors db")
            Exit Sub
        End If

        ' Open runs before the path and flag are stored, so a failing Open leaves the instance
        ' uninitialised and msPath unchanged.
        moVendorDB.Open()

        msPath = sDatabasePath
        mbDBInitialized = True
    End Sub

    Public Function ReOpenSymbolTranslationTable() As Boolean
        If Not moVendorDB Is Nothing Then
            Return moVendorDB.ReOpenSymbolTranslationTable()
        Else
            Return False
        End If
    End Function

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    Public Sub ReleaseInstance()

        ' Dispose runs once the count reaches zero or below; earlier releases only decrement.
        mnRefCount = mnRefCount - 1

        If mnRefCount > 0 Then
            Exit Sub
        End If

        Dispose()
    End Sub

    Public Sub Dispose()
        If Not moVendorDB Is Nothing Then
            moVendorDB.Dispose()
            moVendorDB = Nothing
        End If

        ' Clearing the shared reference makes the next GetInstance build a new object and restart
        ' the count.
        moInstance = Nothing

        mbDBInitialized = False
    End Sub

    Public Function VendorSymbol(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sOTsymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) As String
        Dim sRet As String = ""
        Dim sVendorBaseSymbol As String = ""

        If Not InitDBInternal() Then
            Return sOTsymbol
        End If

        sRet = VendorSymbolEx(nVendorID, sVendorID, sOTsymbol, sCountry, sExchange, nType, sVendorBaseSymbol)

        Return sRet
    End Function

    Public Function VendorSymbolEx(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sOTsymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByRef sVendorBaseSymbol As String) As String
        Dim sRet As String = ""

        'sCountry contains the country to which the Dalriza Symbol belongs, but it could happen that the data requested
        'is for a branch of a company that is listed in a foreign world, for example Vodaphone London is listed in FTSE
        'but it can be requested as LSE. So we need to solve this possible conflict in the CVendorDB.GetVendorSymbol method,
        'so we pass the Exchange that the request symbol belongs and the Country where it is listed separately. In the meanwhile
        'if the Exchange indicates FTSE, then we set the Country to GB explictly for searching on default (if Exchange specified
        'table not existing).
        If sExchange.ToUpper.Contains("LONDON") OrElse sExchange.ToUpper.Contains("FTSE") Then
            ' sCountry is ByVal, so only this lookup sees the override.
            sCountry = "GB"
        End If

        'First by default we set the Vendor Base Symbol the same as Dalriza input symbol, and only if the complete symbol
        'can't be found in translation DB, we try to build it based on Dalriza base symbol and country information (see below).
        sRet = sOTsymbol
        ' Both outputs default to the input symbol, so every early return below hands back the
        ' untranslated symbol.
        sVendorBaseSymbol = sOTsymbol

        If Not InitDBInternal() Then
            Return sRet
        End If

        If nVendorID < 0 Then

            ' With neither an id nor a name there is nothing to look up.
            If sVendorID.Length = 0 Then
                Log(" no vendor id/name infor")
                Return sRet
            End If

            'Get vendor Id By Name
            moVendorDB.GetVendorIDAndName(False, sVendorID, nVendorID)
        End If

        If moVendorDB Is Nothing Then
            Call Log("Vendor Db is nothing")
            Return sRet
        End If

        ' The database lookups need both the id and the name, so the missing one is filled from
        ' the other.
        If sVendorID.Length = 0 Then
            moVendorDB.GetVendorIDAndName(True, sVendorID, nVendorID)
        End If

        'We look for a defined conversion between the given Dalriza base symbol and
        'a vendor base symbol. In order to know which base symbols are defined,
        'find out on Symbol_Translation table in the database.
        '---------------------------------------------
        'NOTE: This database function returns True (not the new symbol
        'computed there, which is ignored) when a conversion is found in the
        'database, so we know we should not build a symbol based on country
        'because this may lead to erroneous results. And we
        'return False if data is not present, so we know we can build the symbol sometimes,
        'based on configured country specific diffs.
        If Not moVendorDB.VendorSymbol(nVendorID, sVendorID, sOTsymbol, sCountry, sExchange, nType, sVendorBaseSymbol, sRet) Then
            'if not found, vendor base symbol should be the same as symbol base received
            'returned in sOTsymbol. These diffs are not treated in the database, so it doesn't
            'mess up with the conversion between a base symbol and a vendor one:
            sRet = sOTsymbol
            ' Keeps a partial result from the failed lookup out of the country-specific step
            ' below.
            sVendorBaseSymbol = sOTsymbol
        End If

        'By now, sRet points to the base symbol, and it's updated with country specific diffs if needed:
        moVendorDB.CountrySpecificSymbols(nVendorID, sRet, sCountry, sExchange, nType, sRet)

        Return sRet
    End Function

    Public Function NirvSymbol(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sOTsymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) As String
        Dim sRet As String = ""

        If Not InitDBInternal() Then
            Return sOTsymbol
        End If

        If nVendorID < 0 Then

            If sVendorID.Length = 0 Then
                Return sOTsymbol
            End If

            'Get vendor Id By Name
            GetVendorIDAndName(False, sVendorID, nVendorID)
        End If

        If sVendorID.Length = 0 Then
            GetVendorIDAndName(True, sVendorID, nVendorID)
        End If

        ' With no translation the input symbol is returned unchanged.
        If Not moVendorDB.GalvevanSymbol(nVendorID, sVendorID, sOTsymbol, sCountry, sExchange, nType, sRet) Then
            sRet = sOTsymbol
        End If

        Return sRet
    End Function

    Public Function ParseForexSymbol(ByVal sOTsymbol As String _
                                   , ByRef sFirstCurrency As String _
                                   , ByRef sSecondCurrency As String _
                                   , ByRef sContributor As String _
                                   , ByRef sSpot As String _
                                   ) As Boolean

        ' Outputs are cleared first, so a False result never leaves values from an earlier call.
        sFirstCurrency = ""
        sSecondCurrency = ""
        sContributor = ""
        sSpot = ""

        If Not InitDBInternal() Then
            Return False
        End If

        If Not moVendorDB.ParseOTForexSymbol(sOTsymbol, sFirstCurrency, sSecondCurrency, sContributor, sSpot) Then
            Return False
        End If

        Return True
    End Function

    Public Function NirvSymbol_Forex(ByVal nVendorID As Integer, ByVal sVendorID As String, ByVal sSymbol As String, ByVal sDefaultContributor As String, ByVal sDefaultContract As String) As String
        Dim sRet As String = sSymbol

        If Not InitDBInternal() Then
            Return sRet
        End If

        If nVendorID < 0 Then

            If sVendorID.Length = 0 Then
                Return sRet
            End If

            'Get vendor Id By Name
            GetVendorIDAndName(False, sVendorID, nVendorID)
        End If

        If sVendorID.Length = 0 Then
            GetVendorIDAndName(True, sVendorID, nVendorID)
        End If

        ' No fallback here; the database result is returned as is.
        sRet = moVendorDB.GalvevanSymbol_Forex(nVendorID, sVendorID, sSymbol, sDefaultContributor, sDefaultContract)

        Return sRet
    End Function

    Public Function GetForexContributors(ByRef asCode() As String, ByRef asDescription() As String) As Integer
        ' Returns 0 and leaves the arrays untouched when the database cannot be opened.
        Dim nCount As Integer = 0

        If Not InitDBInternal() Then
            Return 0
        End If

        moVendorDB.GetForexContributors(asCode, asDescription, nCount)

        Return nCount
    End Function

    Public Function GetForexSpotForwardRateCodes(ByRef asCode() As String, ByRef asDescription() As String) As Integer
        Dim nCount As Integer = 0

        If Not InitDBInternal() Then
            Return 0
        End If

        moVendorDB.GetForexSpotForwardRateCodes(asCode, asDescription, nCount)

        Return nCount
    End Function

    Public Function GetExchangeSuffixes(ByVal nVendorId As Integer _
                                      , ByRef colExchangeSuffixes As Dictionary(Of String, Dictionary(Of String, String)) _
                                      ) As Boolean

        If Not InitDBInternal() Then
            Return False
        End If

        Return moVendorDB.GetExchangeSuffixes(nVendorId, colExchangeSuffixes)
    End Function

    Public Shared Function GetInstance() As CVendorsUtils
        If moInstance Is Nothing Then
            moInstance = New CVendorsUtils
            ' The count restarts only for a new instance, and then becomes 1 below.
            mnRefCount = 0
        End If

        mnRefCount = mnRefCount + 1
        Return moInstance
    End Function

    ''' <summary>
    ''' Instance method for COM clients, which cannot reach shared members; it increments the same
    ''' shared count.
    ''' </summary>
    Public Function GetInstanceVB60() As CVendorsUtils
        Return GetInstance()
    End Function

    Public Sub GetVendorIDAndName(ByVal bGetName As Boolean, ByRef sVendorID As String, ByRef nVendorID As Integer)
        If Not InitDBInternal() Then
            Exit Sub
        End If

        moVendorDB.GetVendorIDAndName(bGetName, sVendorID, nVendorID)
    End Sub

    Public Function IsVendorDBEmpty() As Boolean

        ' Reports only whether the database object exists, not whether its tables hold rows.
        If moVendorDB Is Nothing Then
            Return True
        End If

        Return False
    End Function

    Private Function InitDBInternal() As Boolean
        If mbDBInitialized Then
            Return True
        End If

        ' Nothing to open before the first successful InitDatabase.
        If msPath.Length = 0 Then
            Return False
        End If

        InitDatabase(msPath)

        Return mbDBInitialized
    End Function

    Public Function InsertRecordsIntoSymbolsTranslation(ByVal sSQL As String) As Boolean
        If Not InitDBInternal() Then
            Return False
        End If

        Return moVendorDB.InsertRecordIntoSymbolsTranslationTable(sSQL)
    End Function

    Public Function GetDalrizaSymbolFromTranslation(ByVal nVendorID As Integer _
                                                  , ByVal sVendorSymbolBase As String _
                                                  , ByVal nSymbolType As enuSymbolType _
                                                  , ByRef asNirvSymbols() As String _
                                                  ) As Boolean
        'Comtrade Symbol contains '/' at the beginning, which is a Dalriza Symbol convention and should be removed
        If nVendorID = 14 Then
            If sVendorSymbolBase.StartsWith("/") Then
                sVendorSymbolBase = sVendorSymbolBase.Substring(1)
            End If
        End If

        ' Set by the database call; when False the output array is cleared below.
        Dim bFound As Boolean
        If Not InitDBInternal() Then
            asNirvSymbols = Nothing
            Return False
        End If

        moVendorDB.GetDalrizaSpecificSymbolFromTranslation(nVendorID, sVendorSymbolBase, nSymbolType, asNirvSymbols, bFound)

        If bFound Then
            For i As Integer = 0 To asNirvSymbols.Length - 1
                If Not asNirvSymbols(i).IndexOf("_") < 0 Then
                    ' Keeps only the text before the first underscore, e.g. "ABC_1" becomes "ABC".
                    asNirvSymbols(i) = asNirvSymbols(i).Substring(0, asNirvSymbols(i).IndexOf("_"))
                End If
            Next
            Return True
        Else
            asNirvSymbols = Nothing
            Return False
        End If
    End Function

End Class
