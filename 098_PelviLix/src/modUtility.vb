' Shared helpers for the program: list and data-source constants, error and tracing setup
' forwarded to modOTError, the results database with its condition manager, country-code lookups,
' bar-array conversions and searches, Eastern-time and weekday date arithmetic, and timeframe
' labels. OpenDBResults is the only code here that assigns moDBResults and moConditionsMgr, so
' goDBResults and goConditionsMgr return Nothing until it has run. Both country lookups rebuild
' the same paired code and name arrays on every call and scan them linearly. The bar helpers
' expect dates in ascending order and use nNumBars as the count of valid entries. The date helpers
' all use one module-level Eastern zone instance.
Option Explicit On

Imports CallaRo

Public Module modUtility
    ''' <summary>
    ''' The three list identifiers are strings rather than numbers, so callers compare them as text;
    ''' each value is distinct.
    ''' </summary>
    Public Const STATIC_SYMBOLS_LIST_ID As String = "0"
    Public Const ALL_ANALYZED_LIST_ID As String = "1"
    Public Const POSITIONS_LIST_ID As String = "2"
    Public Const PROGID_AIQDOCUMENT As String = "aiqsdk.document"

    ' Worden identifiers
    Public Const OMNI_DATA_ID As Integer = 1010
    ''' <summary>
    ''' Each data source is described by up to three constants: a numeric id, a display name and a
    ''' one-letter format code. Code that maps between them must keep each source's triple in step,
    ''' and every format letter must stay unique.
    ''' </summary>
    Public Const OMNI_DATA As String = "OMNIDATA"
    Public Const OMNI_DATA_FORMAT As String = "B"
    Public Const WORDEN_DATA_ID As Integer = 1001
    Public Const WORDEN_DATA As String = "TC2000 V4"
    Public Const WORDEN_DATA_FORMAT As String = "W"
    Public Const AIQ_DATA_ID As Integer = 1002
    Public Const AIQ_DATA As String = "AIQ 32"
    Public Const AIQ_DATA_FORMAT As String = "A"

    ''' <summary>
    ''' The CSV source follows the same id, name and format-letter pattern as the groups above.
    ''' </summary>
    Public Const CSV_DATA_ID As Integer = 1003
    Public Const CSV_DATA As String = "CSV"
    Public Const CSV_DATA_FORMAT As String = "V"

    ''' <summary>
    ''' The last two sources have a format letter only, with no numeric id or display name, so any
    ''' lookup by id or name cannot reach them.
    ''' </summary>
    Public Const METASTOCK_DATA_FORMAT As String = "M"

    Public Const CSI_DATA_FORMAT As String = "C"

    ''' <summary>
    ''' Error logging is set up first by modOTError; then two tracing objects are created, each
    ''' writing to its own text file under the user application path. Calling it again replaces both
    ''' global tracing objects with new ones.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
        goRTTracing = New CTracing
        goRTTracing.InitializeTracing("RealTimeTracing", "Real Time Tracing", modAppUtils.UserAppPath & "\RealTimeTracing.txt")
        goOptionsDataTracing = New CTracing
        goOptionsDataTracing.InitializeTracing("OptionsDataTracing", "Options Data Tracing", modAppUtils.UserAppPath & "\OptionsDataTracing.txt")
    End Sub

    ''' <summary>
    ''' Reports the error flag kept by modOTError, and ResetError below clears it; this module only
    ''' forwards both calls.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean

        ErrorOccurred = modOTError.ErrorOccurred()
    End Function

    Public Sub ResetError()

        modOTError.ResetError()
    End Sub

    ''' <summary>
    ''' Raises a deliberate error so the error-handling path can be exercised: number -1 when
    ''' bErrorHasBeenSolved is true, -2 otherwise.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
    End Sub

    ''' <summary>
    ''' Forwards to modOTError so exceptions of the named type are filtered; the overload below
    ''' narrows the filter to one error number.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

    ''' <summary>
    ''' One shared engine instance; OpenDBResults uses it both to create and to open the results
    ''' file.
    ''' </summary>
    Friend moDBEngine As New DAO.DBEngine
    Friend moDBResults As DAO.Database
    Friend moDBResultsDSS As DAO.Database
    ''' <summary>
    ''' Both fields are declared as CConditionManager; only the first is assigned in this module, by
    ''' OpenDBResults.
    ''' </summary>
    Friend moConditionsMgr, moConditionsMgrDSS As CConditionManager

    Public Const MIN_DATE As Date = #1/1/1900#

    <CLSCompliant(False)>
    Public Function goDBEngine() As DAO.DBEngine
        Return moDBEngine
    End Function
    <CLSCompliant(False)>
    Public Function goDBResults() As DAO.Database
        Return moDBResults
    End Function
    <CLSCompliant(False)>
    Public Function goConditionsMgr() As CConditionManager
        Return moConditionsMgr
    End Function
    ''' <summary>Opens the profile's results database (its strategies' results and orders), made where it is missing</summary>
    <CLSCompliant(False)>
    Public Function OpenDBResults(ByVal sPath As String) As DAO.Database
        ' Creates the whole folder chain for the file; if the folder already exists the call does
        ' nothing, so this is done before every open.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
        ' Whether the file is new is decided before it is created, because the schema below must
        ' be added only to a file made by this call.
        Dim bNew As Boolean = Not IO.File.Exists(sPath)
        ' The fresh database is closed at once and reopened on the next line, so schema work and
        ' later use go through one Database object held in moDBResults.
        If bNew Then moDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        moDBResults = moDBEngine.OpenDatabase(sPath)
        ' An existing file is taken as already having the ConditionInfo table, indexes and
        ' queries; nothing here checks or repairs them.
        If bNew Then
            ' The conditions' table that CConditionManager seeks and fills through its queries
            moDBResults.Execute("CREATE TABLE [ConditionInfo] ([ConditionIndex] COUNTER, [Condition] TEXT(255))")
            ' The unique index on Condition means inserting a condition text that is already
            ' stored fails instead of adding a duplicate row.
            moDBResults.Execute("CREATE UNIQUE INDEX [ConditionInfo_SEEK_CONDITIONS] ON [ConditionInfo] ([Condition])")
            moDBResults.Execute("CREATE UNIQUE INDEX [ConditionInfo_SEEK_INDEX] ON [ConditionInfo] ([ConditionIndex])")
            ' Both saved queries take their text through the parCondition parameter, limited to
            ' 255 characters to match the column.
            moDBResults.CreateQueryDef("ConditionInfo_INSERT_CONDITION", "PARAMETERS parCondition TEXT(255); INSERT INTO [ConditionInfo] ([Condition]) VALUES (parCondition)")
            moDBResults.CreateQueryDef("ConditionInfo_DELETE_CONDITION", "PARAMETERS parCondition TEXT(255); DELETE FROM [ConditionInfo] WHERE [Condition] = parCondition")
        End If
        ' The manager is built only after the schema exists. Each call replaces both moDBResults
        ' and moConditionsMgr, so earlier references to the old objects remain valid but are no
        ' longer the module's.
        moConditionsMgr = New CConditionManager(moDBResults)
        Return moDBResults
    End Function
    <CLSCompliant(False)>
    Public Function goDBResultsDSS() As DAO.Database
        Return moDBResultsDSS
    End Function
    <CLSCompliant(False)>
    Public Function goConditionsMgrDSS() As CConditionManager
        Return moConditionsMgrDSS
    End Function

    ''' <summary>
    ''' Looks up the name for a two-letter code, ignoring letter case; for example "us" gives
    ''' TL("UNITED STATES"), while a two-letter code not in the table, such as "QQ", ends up as
    ''' TL("other").
    ''' </summary>
    Public Function ConvertISOCountryCodeToName(ByVal sCountryCode As String) As String
        Dim asCountryCode() As String
        Dim asCountry() As String
        Dim nNumCountries, i As Integer

        ' The length check uses the trimmed text, so only an input that is two characters after
        ' trimming reaches the table lookup.
        If Len(Trim(sCountryCode)) <> 2 Then
            ConvertISOCountryCodeToName = sCountryCode
            ' Err.Raise throws out of the function, so the caller sees an error rather than a
            ' returned value.
            Err.Raise(-1, "modUtility.ConvertISOCountryCode", TL("Invalid country code: %1", sCountryCode))
            Exit Function
        End If
        ' The table is rebuilt on each call, and nNumCountries bounds the loop to the filled
        ' entries.
        nNumCountries = FillCountryCodeArrays(asCountryCode, asCountry)
        For i = 0 To nNumCountries - 1
            ' vbTextCompare makes the match case-insensitive, so "de", "De" and "DE" all find the
            ' same entry.
            If StrComp(sCountryCode, asCountryCode(i), vbTextCompare) = 0 Then
                ConvertISOCountryCodeToName = asCountry(i)
                Exit Function
            End If
        Next i

        ' An unknown code recurses once with "ZZ", which is in the table and returns its
        ' translated "other" name, so the recursion always stops after one level.
        ConvertISOCountryCodeToName = ConvertISOCountryCodeToName("ZZ")
    End Function
    ''' <summary>
    ''' Reverse lookup from name to code, ignoring letter case; a name that matches nothing returns
    ''' "ZZ".
    ''' </summary>
    Public Function ConvertCountryToISOCountryCode(ByVal sCountry As String) As String
        Dim asCountryCode() As String
        Dim asCountry() As String
        Dim nNumCountries, i As Integer

        nNumCountries = FillCountryCodeArrays(asCountryCode, asCountry)
        For i = 0 To nNumCountries - 1
            ' Names stored through TL are matched in their translated form, so for those entries
            ' the caller must pass the text the active translation produces; for example TL("Any")
            ' maps back to "??".
            If StrComp(sCountry, asCountry(i), vbTextCompare) = 0 Then
                ConvertCountryToISOCountryCode = asCountryCode(i)
                Exit Function
            End If
        Next i

        ' "ZZ" is the same fallback code that ConvertISOCountryCodeToName uses for unknown codes,
        ' so the two functions round-trip through the "other" entry.
        ConvertCountryToISOCountryCode = "ZZ"
    End Function

    ''' <summary>
    ''' Fills the two arrays in parallel, so index i of asCountryCode always belongs to index i of
    ''' asCountry, and returns how many pairs were written.
    ''' </summary>
    Private Function FillCountryCodeArrays(ByRef asCountryCode() As String, ByRef asCountry() As String) As Integer
        ' Room for 301 pairs is reserved first; the surplus is cut off at the end, so adding
        ' entries past that number would fail with an index error.
        ReDim asCountryCode(300)
        ReDim asCountry(300)
        Dim nIndex As Integer = 0

        ' Entries run in name order, one code and name per pair; the lookups are linear, so order
        ' affects only which entry wins if a code or name were ever listed twice.
        asCountryCode(nIndex) = "AF"
        asCountry(nIndex) = "AFGHANISTAN"
        nIndex += 1
        asCountryCode(nIndex) = "AL"
        asCountry(nIndex) = "ALBANIA"
        nIndex += 1
        asCountryCode(nIndex) = "DZ"
        asCountry(nIndex) = "ALGERIA"
        nIndex += 1
        asCountryCode(nIndex) = "AS"
        asCountry(nIndex) = "AMERICAN SAMOA"
        nIndex += 1
        asCountryCode(nIndex) = "AD"
        asCountry(nIndex) = "ANDORRA"
        nIndex += 1
        asCountryCode(nIndex) = "AO"
        asCountry(nIndex) = "ANGOLA"
        nIndex += 1
        asCountryCode(nIndex) = "AI"
        asCountry(nIndex) = "ANGUILLA"
        nIndex += 1
        asCountryCode(nIndex) = "AQ"
        asCountry(nIndex) = "ANTARCTICA"
        nIndex += 1
        asCountryCode(nIndex) = "AG"
        asCountry(nIndex) = "ANTIGUA AND BARBUDA"
        nIndex += 1
        asCountryCode(nIndex) = "AR"
        asCountry(nIndex) = "ARGENTINA"
        nIndex += 1
        asCountryCode(nIndex) = "AM"
        asCountry(nIndex) = "ARMENIA"
        nIndex += 1
        asCountryCode(nIndex) = "AW"
        asCountry(nIndex) = "ARUBA"
        nIndex += 1
        asCountryCode(nIndex) = "AU"
        ' Only some names pass through TL and are shown in the active language; the others stay as
        ' fixed English text.
        asCountry(nIndex) = TL("AUSTRALIA")
        nIndex += 1
        asCountryCode(nIndex) = "AT"
        asCountry(nIndex) = TL("AUSTRIA")
        nIndex += 1
        asCountryCode(nIndex) = "AZ"
        asCountry(nIndex) = "AZERBAIJAN"
        nIndex += 1
        asCountryCode(nIndex) = "BS"
        asCountry(nIndex) = "BAHAMAS"
        nIndex += 1
        asCountryCode(nIndex) = "BH"
        asCountry(nIndex) = "BAHRAIN"
        nIndex += 1
        asCountryCode(nIndex) = "BD"
        asCountry(nIndex) = "BANGLADESH"
        nIndex += 1
        asCountryCode(nIndex) = "BB"
        asCountry(nIndex) = "BARBADOS"
        nIndex += 1
        asCountryCode(nIndex) = "BY"
        asCountry(nIndex) = "BELARUS"
        nIndex += 1
        asCountryCode(nIndex) = "BE"
        asCountry(nIndex) = TL("BELGIUM")
        nIndex += 1
        asCountryCode(nIndex) = "BZ"
        asCountry(nIndex) = "BELIZE"
        nIndex += 1
        asCountryCode(nIndex) = "BJ"
        asCountry(nIndex) = "BENIN"
        nIndex += 1
        asCountryCode(nIndex) = "BM"
        asCountry(nIndex) = "BERMUDA"
        nIndex += 1
        asCountryCode(nIndex) = "BT"
        asCountry(nIndex) = "BHUTAN"
        nIndex += 1
        asCountryCode(nIndex) = "BO"
        asCountry(nIndex) = "BOLIVIA"
        nIndex += 1
        asCountryCode(nIndex) = "BA"
        asCountry(nIndex) = "BOSNIA AND HERZEGOWINA"
        nIndex += 1
        asCountryCode(nIndex) = "BW"
        asCountry(nIndex) = "BOTSWANA"
        nIndex += 1
        asCountryCode(nIndex) = "BV"
        asCountry(nIndex) = "BOUVET ISLAND"
        nIndex += 1
        asCountryCode(nIndex) = "BR"
        asCountry(nIndex) = "BRAZIL"
        nIndex += 1
        asCountryCode(nIndex) = "IO"
        asCountry(nIndex) = "BRITISH INDIAN OCEAN TERRITORY"
        nIndex += 1
        asCountryCode(nIndex) = "BN"
        asCountry(nIndex) = "BRUNEI DARUSSALAM"
        nIndex += 1
        asCountryCode(nIndex) = "BG"
        asCountry(nIndex) = "BULGARIA"
        nIndex += 1
        asCountryCode(nIndex) = "BF"
        asCountry(nIndex) = "BURKINA FASO"
        nIndex += 1
        asCountryCode(nIndex) = "BI"
        asCountry(nIndex) = "BURUNDI"
        nIndex += 1
        asCountryCode(nIndex) = "KH"
        asCountry(nIndex) = "CAMBODIA"
        nIndex += 1
        asCountryCode(nIndex) = "CM"
        asCountry(nIndex) = "CAMEROON"
        nIndex += 1
        asCountryCode(nIndex) = "CA"
        asCountry(nIndex) = TL("CANADA")
        nIndex += 1
        asCountryCode(nIndex) = "CV"
        asCountry(nIndex) = "CAPE VERDE"
        nIndex += 1
        asCountryCode(nIndex) = "KY"
        asCountry(nIndex) = "CAYMAN ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "CF"
        asCountry(nIndex) = "CENTRAL AFRICAN REPUBLIC"
        nIndex += 1
        asCountryCode(nIndex) = "TD"
        asCountry(nIndex) = "CHAD"
        nIndex += 1
        asCountryCode(nIndex) = "CL"
        asCountry(nIndex) = "CHILE"
        nIndex += 1
        asCountryCode(nIndex) = "CN"
        asCountry(nIndex) = TL("CHINA")
        nIndex += 1
        asCountryCode(nIndex) = "CX"
        asCountry(nIndex) = "CHRISTMAS ISLAND"
        nIndex += 1
        asCountryCode(nIndex) = "CC"
        asCountry(nIndex) = "COCOS (KEELING) ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "CO"
        asCountry(nIndex) = "COLOMBIA"
        nIndex += 1
        asCountryCode(nIndex) = "KM"
        asCountry(nIndex) = "COMOROS"
        nIndex += 1
        asCountryCode(nIndex) = "CG"
        asCountry(nIndex) = "CONGO"
        nIndex += 1
        asCountryCode(nIndex) = "CD"
        asCountry(nIndex) = "CONGO, THE DEMOCRATIC REPUBLIC OF THE"
        nIndex += 1
        asCountryCode(nIndex) = "CK"
        asCountry(nIndex) = "COOK ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "CR"
        asCountry(nIndex) = "COSTA RICA"
        nIndex += 1
        asCountryCode(nIndex) = "CI"
        asCountry(nIndex) = "COTE D'IVOIRE"
        nIndex += 1
        asCountryCode(nIndex) = "HR"
        asCountry(nIndex) = "CROATIA (local name: Hrvatska)"
        nIndex += 1
        asCountryCode(nIndex) = "CU"
        asCountry(nIndex) = "CUBA"
        nIndex += 1
        asCountryCode(nIndex) = "CY"
        asCountry(nIndex) = "CYPRUS"
        nIndex += 1
        asCountryCode(nIndex) = "CZ"
        asCountry(nIndex) = "CZECH REPUBLIC"
        nIndex += 1
        asCountryCode(nIndex) = "DK"
        asCountry(nIndex) = TL("DENMARK")
        nIndex += 1
        asCountryCode(nIndex) = "DJ"
        asCountry(nIndex) = "DJIBOUTI"
        nIndex += 1
        asCountryCode(nIndex) = "DM"
        asCountry(nIndex) = "DOMINICA"
        nIndex += 1
        asCountryCode(nIndex) = "DO"
        asCountry(nIndex) = "DOMINICAN REPUBLIC"
        nIndex += 1
        asCountryCode(nIndex) = "TP"
        asCountry(nIndex) = "EAST TIMOR"
        nIndex += 1
        asCountryCode(nIndex) = "EC"
        asCountry(nIndex) = "ECUADOR"
        nIndex += 1
        asCountryCode(nIndex) = "EG"
        asCountry(nIndex) = "EGYPT"
        nIndex += 1
        asCountryCode(nIndex) = "SV"
        asCountry(nIndex) = "EL SALVADOR"
        nIndex += 1
        asCountryCode(nIndex) = "GQ"
        asCountry(nIndex) = "EQUATORIAL GUINEA"
        nIndex += 1
        asCountryCode(nIndex) = "ER"
        asCountry(nIndex) = "ERITREA"
        nIndex += 1
        asCountryCode(nIndex) = "EE"
        asCountry(nIndex) = "ESTONIA"
        nIndex += 1
        asCountryCode(nIndex) = "ET"
        asCountry(nIndex) = "ETHIOPIA"
        nIndex += 1
        asCountryCode(nIndex) = "FK"
        asCountry(nIndex) = "FALKLAND ISLANDS (MALVINAS)"
        nIndex += 1
        asCountryCode(nIndex) = "FO"
        asCountry(nIndex) = "FAROE ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "FJ"
        asCountry(nIndex) = "FIJI"
        nIndex += 1
        asCountryCode(nIndex) = "FI"
        asCountry(nIndex) = TL("FINLAND")
        nIndex += 1
        asCountryCode(nIndex) = "FR"
        asCountry(nIndex) = TL("FRANCE")
        nIndex += 1
        asCountryCode(nIndex) = "FX"
        asCountry(nIndex) = "FRANCE, METROPOLITAN"
        nIndex += 1
        asCountryCode(nIndex) = "GF"
        asCountry(nIndex) = "FRENCH GUIANA"
        nIndex += 1
        asCountryCode(nIndex) = "PF"
        asCountry(nIndex) = "FRENCH POLYNESIA"
        nIndex += 1
        asCountryCode(nIndex) = "TF"
        asCountry(nIndex) = "FRENCH SOUTHERN TERRITORIES"
        nIndex += 1
        asCountryCode(nIndex) = "GA"
        asCountry(nIndex) = "GABON"
        nIndex += 1
        asCountryCode(nIndex) = "GM"
        asCountry(nIndex) = "GAMBIA"
        nIndex += 1
        asCountryCode(nIndex) = "GE"
        asCountry(nIndex) = "GEORGIA"
        nIndex += 1
        asCountryCode(nIndex) = "DE"
        asCountry(nIndex) = TL("GERMANY")
        nIndex += 1
        asCountryCode(nIndex) = "GH"
        asCountry(nIndex) = "GHANA"
        nIndex += 1
        asCountryCode(nIndex) = "GI"
        asCountry(nIndex) = "GIBRALTAR"
        nIndex += 1
        asCountryCode(nIndex) = "GR"
        asCountry(nIndex) = TL("GREECE")
        nIndex += 1
        asCountryCode(nIndex) = "GL"
        asCountry(nIndex) = TL("GREENLAND")
        nIndex += 1
        asCountryCode(nIndex) = "GD"
        asCountry(nIndex) = TL("GRENADA")
        nIndex += 1
        asCountryCode(nIndex) = "GP"
        asCountry(nIndex) = "GUADELOUPE"
        nIndex += 1
        asCountryCode(nIndex) = "GU"
        asCountry(nIndex) = "GUAM"
        nIndex += 1
        asCountryCode(nIndex) = "GT"
        asCountry(nIndex) = "GUATEMALA"
        nIndex += 1
        asCountryCode(nIndex) = "GN"
        asCountry(nIndex) = "GUINEA"
        nIndex += 1
        asCountryCode(nIndex) = "GW"
        asCountry(nIndex) = "GUINEA-BISSAU"
        nIndex += 1
        asCountryCode(nIndex) = "GY"
        asCountry(nIndex) = "GUYANA"
        nIndex += 1
        asCountryCode(nIndex) = "HT"
        asCountry(nIndex) = "HAITI"
        nIndex += 1
        asCountryCode(nIndex) = "HM"
        asCountry(nIndex) = "HEARD AND MC DONALD ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "VA"
        asCountry(nIndex) = "HOLY SEE (VATICAN CITY STATE)"
        nIndex += 1
        asCountryCode(nIndex) = "HN"
        asCountry(nIndex) = "HONDURAS"
        nIndex += 1
        asCountryCode(nIndex) = "HK"
        asCountry(nIndex) = TL("HONG KONG")
        nIndex += 1
        asCountryCode(nIndex) = "HU"
        asCountry(nIndex) = TL("HUNGARY")
        nIndex += 1
        asCountryCode(nIndex) = "IS"
        asCountry(nIndex) = TL("ICELAND")
        nIndex += 1
        asCountryCode(nIndex) = "IN"
        asCountry(nIndex) = "INDIA"
        nIndex += 1
        asCountryCode(nIndex) = "ID"
        asCountry(nIndex) = "INDONESIA"
        nIndex += 1
        asCountryCode(nIndex) = "IR"
        asCountry(nIndex) = "IRAN (ISLAMIC REPUBLIC OF)"
        nIndex += 1
        asCountryCode(nIndex) = "IQ"
        asCountry(nIndex) = "IRAQ"
        nIndex += 1
        asCountryCode(nIndex) = "IE"
        asCountry(nIndex) = TL("IRELAND")
        nIndex += 1
        asCountryCode(nIndex) = "IL"
        asCountry(nIndex) = TL("ISRAEL")
        nIndex += 1
        asCountryCode(nIndex) = "IT"
        asCountry(nIndex) = TL("ITALY")
        nIndex += 1
        asCountryCode(nIndex) = "JM"
        asCountry(nIndex) = "JAMAICA"
        nIndex += 1
        asCountryCode(nIndex) = "JP"
        asCountry(nIndex) = TL("JAPAN")
        nIndex += 1
        asCountryCode(nIndex) = "JO"
        asCountry(nIndex) = "JORDAN"
        nIndex += 1
        asCountryCode(nIndex) = "KZ"
        asCountry(nIndex) = "KAZAKHSTAN"
        nIndex += 1
        asCountryCode(nIndex) = "KE"
        asCountry(nIndex) = "KENYA"
        nIndex += 1
        asCountryCode(nIndex) = "KI"
        asCountry(nIndex) = "KIRIBATI"
        nIndex += 1
        asCountryCode(nIndex) = "KP"
        asCountry(nIndex) = "KOREA, DEMOCRATIC PEOPLE'S REPUBLIC OF"
        nIndex += 1
        asCountryCode(nIndex) = "KR"
        asCountry(nIndex) = "KOREA, REPUBLIC OF"
        nIndex += 1
        asCountryCode(nIndex) = "KW"
        asCountry(nIndex) = TL("KUWAIT")
        nIndex += 1
        asCountryCode(nIndex) = "KG"
        asCountry(nIndex) = "KYRGYZSTAN"
        nIndex += 1
        asCountryCode(nIndex) = "LA"
        asCountry(nIndex) = "LAO PEOPLE'S DEMOCRATIC REPUBLIC"
        nIndex += 1
        asCountryCode(nIndex) = "LV"
        asCountry(nIndex) = "LATVIA"
        nIndex += 1
        asCountryCode(nIndex) = "LB"
        asCountry(nIndex) = "LEBANON"
        nIndex += 1
        asCountryCode(nIndex) = "LS"
        asCountry(nIndex) = "LESOTHO"
        nIndex += 1
        asCountryCode(nIndex) = "LR"
        asCountry(nIndex) = "LIBERIA"
        nIndex += 1
        asCountryCode(nIndex) = "LY"
        asCountry(nIndex) = "LIBYAN ARAB JAMAHIRIYA"
        nIndex += 1
        asCountryCode(nIndex) = "LI"
        asCountry(nIndex) = TL("LIECHTENSTEIN")
        nIndex += 1
        asCountryCode(nIndex) = "LT"
        asCountry(nIndex) = "LITHUANIA"
        nIndex += 1
        asCountryCode(nIndex) = "LU"
        asCountry(nIndex) = TL("LUXEMBOURG")
        nIndex += 1
        asCountryCode(nIndex) = "MO"
        asCountry(nIndex) = "MACAU"
        nIndex += 1
        asCountryCode(nIndex) = "MK"
        asCountry(nIndex) = "MACEDONIA, THE FORMER YUGOSLAV REPUBLIC OF"
        nIndex += 1
        asCountryCode(nIndex) = "MG"
        asCountry(nIndex) = "MADAGASCAR"
        nIndex += 1
        asCountryCode(nIndex) = "MW"
        asCountry(nIndex) = "MALAWI"
        nIndex += 1
        asCountryCode(nIndex) = "MY"
        asCountry(nIndex) = "MALAYSIA"
        nIndex += 1
        asCountryCode(nIndex) = "MV"
        asCountry(nIndex) = "MALDIVES"
        nIndex += 1
        asCountryCode(nIndex) = "ML"
        asCountry(nIndex) = "MALI"
        nIndex += 1
        asCountryCode(nIndex) = "MT"
        asCountry(nIndex) = "MALTA"
        nIndex += 1
        asCountryCode(nIndex) = "MH"
        asCountry(nIndex) = "MARSHALL ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "MQ"
        asCountry(nIndex) = "MARTINIQUE"
        nIndex += 1
        asCountryCode(nIndex) = "MR"
        asCountry(nIndex) = "MAURITANIA"
        nIndex += 1
        asCountryCode(nIndex) = "MU"
        asCountry(nIndex) = "MAURITIUS"
        nIndex += 1
        asCountryCode(nIndex) = "YT"
        asCountry(nIndex) = "MAYOTTE"
        nIndex += 1
        asCountryCode(nIndex) = "MX"
        asCountry(nIndex) = TL("MEXICO")
        nIndex += 1
        asCountryCode(nIndex) = "FM"
        asCountry(nIndex) = "MICRONESIA, FEDERATED STATES OF"
        nIndex += 1
        asCountryCode(nIndex) = "MD"
        asCountry(nIndex) = "MOLDOVA, REPUBLIC OF"
        nIndex += 1
        asCountryCode(nIndex) = "MC"
        asCountry(nIndex) = "MONACO"
        nIndex += 1
        asCountryCode(nIndex) = "MN"
        asCountry(nIndex) = "MONGOLIA"
        nIndex += 1
        asCountryCode(nIndex) = "MS"
        asCountry(nIndex) = "MONTSERRAT"
        nIndex += 1
        asCountryCode(nIndex) = "MA"
        asCountry(nIndex) = "MOROCCO"
        nIndex += 1
        asCountryCode(nIndex) = "MZ"
        asCountry(nIndex) = "MOZAMBIQUE"
        nIndex += 1
        asCountryCode(nIndex) = "MM"
        asCountry(nIndex) = "MYANMAR"
        nIndex += 1
        asCountryCode(nIndex) = "NA"
        asCountry(nIndex) = "NAMIBIA"
        nIndex += 1
        asCountryCode(nIndex) = "NR"
        asCountry(nIndex) = "NAURU"
        nIndex += 1
        asCountryCode(nIndex) = "NP"
        asCountry(nIndex) = "NEPAL"
        nIndex += 1
        asCountryCode(nIndex) = "NL"
        asCountry(nIndex) = TL("NETHERLANDS")
        nIndex += 1
        asCountryCode(nIndex) = "AN"
        asCountry(nIndex) = "NETHERLANDS ANTILLES"
        nIndex += 1
        asCountryCode(nIndex) = "NC"
        asCountry(nIndex) = "NEW CALEDONIA"
        nIndex += 1
        asCountryCode(nIndex) = "NZ"
        asCountry(nIndex) = TL("NEW ZEALAND")
        nIndex += 1
        asCountryCode(nIndex) = "NI"
        asCountry(nIndex) = "NICARAGUA"
        nIndex += 1
        asCountryCode(nIndex) = "NE"
        asCountry(nIndex) = "NIGER"
        nIndex += 1
        asCountryCode(nIndex) = "NG"
        asCountry(nIndex) = "NIGERIA"
        nIndex += 1
        asCountryCode(nIndex) = "NU"
        asCountry(nIndex) = "NIUE"
        nIndex += 1
        asCountryCode(nIndex) = "NF"
        asCountry(nIndex) = "NORFOLK ISLAND"
        nIndex += 1
        asCountryCode(nIndex) = "MP"
        asCountry(nIndex) = "NORTHERN MARIANA ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "NO"
        asCountry(nIndex) = TL("NORWAY")
        nIndex += 1
        asCountryCode(nIndex) = "OM"
        asCountry(nIndex) = "OMAN"
        nIndex += 1
        asCountryCode(nIndex) = "PK"
        asCountry(nIndex) = "PAKISTAN"
        nIndex += 1
        asCountryCode(nIndex) = "PW"
        asCountry(nIndex) = "PALAU"
        nIndex += 1
        asCountryCode(nIndex) = "PS"
        asCountry(nIndex) = "PALESTINIAN TERRITORY, OCCUPIED"
        nIndex += 1
        asCountryCode(nIndex) = "PA"
        asCountry(nIndex) = "PANAMA"
        nIndex += 1
        asCountryCode(nIndex) = "PG"
        asCountry(nIndex) = "PAPUA NEW GUINEA"
        nIndex += 1
        asCountryCode(nIndex) = "PY"
        asCountry(nIndex) = "PARAGUAY"
        nIndex += 1
        asCountryCode(nIndex) = "PE"
        asCountry(nIndex) = "PERU"
        nIndex += 1
        asCountryCode(nIndex) = "PH"
        asCountry(nIndex) = "PHILIPPINES"
        nIndex += 1
        asCountryCode(nIndex) = "PN"
        asCountry(nIndex) = "PITCAIRN"
        nIndex += 1
        asCountryCode(nIndex) = "PL"
        asCountry(nIndex) = "POLAND"
        nIndex += 1
        asCountryCode(nIndex) = "PT"
        asCountry(nIndex) = TL("PORTUGAL")
        nIndex += 1
        asCountryCode(nIndex) = "PR"
        asCountry(nIndex) = "PUERTO RICO"
        nIndex += 1
        asCountryCode(nIndex) = "QA"
        asCountry(nIndex) = TL("QATAR")
        nIndex += 1
        asCountryCode(nIndex) = "RE"
        asCountry(nIndex) = "REUNION"
        nIndex += 1
        asCountryCode(nIndex) = "RO"
        asCountry(nIndex) = TL("ROMANIA")
        nIndex += 1
        asCountryCode(nIndex) = "RU"
        asCountry(nIndex) = TL("RUSSIAN FEDERATION")
        nIndex += 1
        asCountryCode(nIndex) = "RW"
        asCountry(nIndex) = "RWANDA"
        nIndex += 1
        asCountryCode(nIndex) = "KN"
        asCountry(nIndex) = "SAINT KITTS AND NEVIS"
        nIndex += 1
        asCountryCode(nIndex) = "LC"
        asCountry(nIndex) = "SAINT LUCIA"
        nIndex += 1
        asCountryCode(nIndex) = "VC"
        asCountry(nIndex) = "SAINT VINCENT AND THE GRENADINES"
        nIndex += 1
        asCountryCode(nIndex) = "WS"
        asCountry(nIndex) = "SAMOA"
        nIndex += 1
        asCountryCode(nIndex) = "SM"
        asCountry(nIndex) = "SAN MARINO"
        nIndex += 1
        asCountryCode(nIndex) = "ST"
        asCountry(nIndex) = "SAO TOME AND PRINCIPE"
        nIndex += 1
        asCountryCode(nIndex) = "SA"
        asCountry(nIndex) = TL("SAUDI ARABIA")
        nIndex += 1
        asCountryCode(nIndex) = "SN"
        asCountry(nIndex) = "SENEGAL"
        nIndex += 1
        asCountryCode(nIndex) = "SC"
        asCountry(nIndex) = "SEYCHELLES"
        nIndex += 1
        asCountryCode(nIndex) = "SL"
        asCountry(nIndex) = "SIERRA LEONE"
        nIndex += 1
        asCountryCode(nIndex) = "SG"
        asCountry(nIndex) = TL("SINGAPORE")
        nIndex += 1
        asCountryCode(nIndex) = "SK"
        asCountry(nIndex) = "SLOVAKIA (Slovak Republic)"
        nIndex += 1
        asCountryCode(nIndex) = "SI"
        asCountry(nIndex) = "SLOVENIA"
        nIndex += 1
        asCountryCode(nIndex) = "SB"
        asCountry(nIndex) = "SOLOMON ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "SO"
        asCountry(nIndex) = "SOMALIA"
        nIndex += 1
        asCountryCode(nIndex) = "ZA"
        asCountry(nIndex) = TL("SOUTH AFRICA")
        nIndex += 1
        asCountryCode(nIndex) = "GS"
        asCountry(nIndex) = "SOUTH GEORGIA AND THE SOUTH SANDWICH ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "ES"
        asCountry(nIndex) = TL("SPAIN")
        nIndex += 1
        asCountryCode(nIndex) = "LK"
        asCountry(nIndex) = "SRI LANKA"
        nIndex += 1
        asCountryCode(nIndex) = "SH"
        asCountry(nIndex) = "ST. HELENA"
        nIndex += 1
        asCountryCode(nIndex) = "PM"
        asCountry(nIndex) = "ST. PIERRE AND MIQUELON"
        nIndex += 1
        asCountryCode(nIndex) = "SD"
        asCountry(nIndex) = "SUDAN"
        nIndex += 1
        asCountryCode(nIndex) = "SR"
        asCountry(nIndex) = "SURINAME"
        nIndex += 1
        asCountryCode(nIndex) = "SJ"
        asCountry(nIndex) = "SVALBARD AND JAN MAYEN ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "SZ"
        asCountry(nIndex) = "SWAZILAND"
        nIndex += 1
        asCountryCode(nIndex) = "SE"
        asCountry(nIndex) = TL("SWEDEN")
        nIndex += 1
        asCountryCode(nIndex) = "CH"
        asCountry(nIndex) = TL("SWITZERLAND")
        nIndex += 1
        asCountryCode(nIndex) = "SY"
        asCountry(nIndex) = "SYRIAN ARAB REPUBLIC"
        nIndex += 1
        asCountryCode(nIndex) = "TW"
        asCountry(nIndex) = "TAIWAN, PROVINCE OF CHINA"
        nIndex += 1
        asCountryCode(nIndex) = "TJ"
        asCountry(nIndex) = "TAJIKISTAN"
        nIndex += 1
        asCountryCode(nIndex) = "TZ"
        asCountry(nIndex) = "TANZANIA, UNITED REPUBLIC OF"
        nIndex += 1
        asCountryCode(nIndex) = "TH"
        asCountry(nIndex) = "THAILAND"
        nIndex += 1
        asCountryCode(nIndex) = "TG"
        asCountry(nIndex) = "TOGO"
        nIndex += 1
        asCountryCode(nIndex) = "TK"
        asCountry(nIndex) = "TOKELAU"
        nIndex += 1
        asCountryCode(nIndex) = "TO"
        asCountry(nIndex) = "TONGA"
        nIndex += 1
        asCountryCode(nIndex) = "TT"
        asCountry(nIndex) = "TRINIDAD AND TOBAGO"
        nIndex += 1
        asCountryCode(nIndex) = "TN"
        asCountry(nIndex) = "TUNISIA"
        nIndex += 1
        asCountryCode(nIndex) = "TR"
        asCountry(nIndex) = "TURKEY"
        nIndex += 1
        asCountryCode(nIndex) = "TM"
        asCountry(nIndex) = "TURKMENISTAN"
        nIndex += 1
        asCountryCode(nIndex) = "TC"
        asCountry(nIndex) = "TURKS AND CAICOS ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "TV"
        asCountry(nIndex) = "TUVALU"
        nIndex += 1
        asCountryCode(nIndex) = "UG"
        asCountry(nIndex) = "UGANDA"
        nIndex += 1
        asCountryCode(nIndex) = "UA"
        asCountry(nIndex) = "UKRAINE"
        nIndex += 1
        asCountryCode(nIndex) = "AE"
        asCountry(nIndex) = TL("UNITED ARAB EMIRATES")
        nIndex += 1
        asCountryCode(nIndex) = "GB"
        asCountry(nIndex) = TL("UNITED KINGDOM")
        nIndex += 1
        asCountryCode(nIndex) = "US"
        asCountry(nIndex) = TL("UNITED STATES")
        nIndex += 1
        asCountryCode(nIndex) = "UM"
        asCountry(nIndex) = "UNITED STATES MINOR OUTLYING ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "UY"
        asCountry(nIndex) = "URUGUAY"
        nIndex += 1
        asCountryCode(nIndex) = "UZ"
        asCountry(nIndex) = "UZBEKISTAN"
        nIndex += 1
        asCountryCode(nIndex) = "VU"
        asCountry(nIndex) = "VANUATU"
        nIndex += 1
        asCountryCode(nIndex) = "VE"
        asCountry(nIndex) = "VENEZUELA"
        nIndex += 1
        asCountryCode(nIndex) = "VN"
        asCountry(nIndex) = "VIETNAM"
        nIndex += 1
        asCountryCode(nIndex) = "VG"
        asCountry(nIndex) = "VIRGIN ISLANDS (BRITISH)"
        nIndex += 1
        asCountryCode(nIndex) = "VI"
        asCountry(nIndex) = "VIRGIN ISLANDS (U.S.)"
        nIndex += 1
        asCountryCode(nIndex) = "WF"
        asCountry(nIndex) = "WALLIS AND FUTUNA ISLANDS"
        nIndex += 1
        asCountryCode(nIndex) = "EH"
        asCountry(nIndex) = "WESTERN SAHARA"
        nIndex += 1
        asCountryCode(nIndex) = "YE"
        asCountry(nIndex) = "YEMEN"
        nIndex += 1
        asCountryCode(nIndex) = "YU"
        asCountry(nIndex) = "YUGOSLAVIA"
        nIndex += 1
        asCountryCode(nIndex) = "ZM"
        asCountry(nIndex) = "ZAMBIA"
        nIndex += 1
        asCountryCode(nIndex) = "ZW"
        asCountry(nIndex) = "ZIMBABWE"
        nIndex += 1
        ' "ZZ" must remain in the table because ConvertISOCountryCodeToName falls back to it;
        ' removing it would make that fallback recurse without end.
        asCountryCode(nIndex) = "ZZ"
        asCountry(nIndex) = TL("other")
        nIndex += 1
        ' "??" stands for any country and is the last real entry; it has two characters, so it
        ' passes the length check in ConvertISOCountryCodeToName.
        asCountryCode(nIndex) = "??"
        asCountry(nIndex) = TL("Any")
        nIndex += 1

        ' ReDim Preserve trims both arrays to exactly nIndex elements, so Length equals the
        ' returned count.
        ReDim Preserve asCountryCode(nIndex - 1)
        ReDim Preserve asCountry(nIndex - 1)
        Return nIndex
    End Function

    ''' <summary>
    ''' Compares two dates down to the whole second; milliseconds are dropped before comparing, so
    ''' 10:00:00.900 and 10:00:00.100 compare equal and return 0. The result is negative, zero or
    ''' positive, as with CompareTo.
    ''' </summary>
    Public Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer

        ' Rebuilding the value with the constructor keeps year through second only; the Kind is
        ' not carried over either, so the two values compare on clock time alone.
        dDate1 = New Date(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
        dDate2 = New Date(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)
        Return dDate1.CompareTo(dDate2)
    End Function

    ''' <summary>
    ''' Splits an array of bars into seven parallel arrays, one per field, so the same index i in
    ''' each array describes bar i.
    ''' </summary>
    Public Sub ConvertBarsInfoToArrays(ByVal atBars() As TypeBarInfo, ByVal nNumBars As Integer, _
                                       ByRef adDate() As Date, _
                                       ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                       ByRef afLow() As Single, ByRef afClose() As Single, _
                                       ByRef afVolume() As Single, ByRef afOpenInt() As Single)
        Dim i As Integer

        ' An output array is reallocated only when it is Nothing or has a different length, so a
        ' caller passing arrays of the right size has them reused and overwritten. With nNumBars
        ' zero each array becomes empty.
        If adDate Is Nothing OrElse adDate.Length <> nNumBars Then ReDim adDate(nNumBars - 1)
        If afOpen Is Nothing OrElse afOpen.Length <> nNumBars Then ReDim afOpen(nNumBars - 1)
        If afHigh Is Nothing OrElse afHigh.Length <> nNumBars Then ReDim afHigh(nNumBars - 1)
        If afLow Is Nothing OrElse afLow.Length <> nNumBars Then ReDim afLow(nNumBars - 1)
        If afClose Is Nothing OrElse afClose.Length <> nNumBars Then ReDim afClose(nNumBars - 1)
        If afVolume Is Nothing OrElse afVolume.Length <> nNumBars Then ReDim afVolume(nNumBars - 1)
        If afOpenInt Is Nothing OrElse afOpenInt.Length <> nNumBars Then ReDim afOpenInt(nNumBars - 1)

        ' atBars must hold at least nNumBars entries; only those leading entries are copied.
        For i = 0 To nNumBars - 1
            adDate(i) = atBars(i).dDate
            afOpen(i) = atBars(i).tQuote.fOpen
            afHigh(i) = atBars(i).tQuote.fHigh
            afLow(i) = atBars(i).tQuote.fLow
            afClose(i) = atBars(i).tQuote.fClose
            afVolume(i) = atBars(i).tQuote.fVolume
            afOpenInt(i) = atBars(i).tQuote.fOpenInt
        Next i
    End Sub

    ''' <summary>
    ''' The reverse of ConvertBarsInfoToArrays: each input array must hold at least nNumBars values,
    ''' and atBars is reallocated only when its length differs.
    ''' </summary>
    Public Sub ConvertArraysToBarsInfo(ByRef adDate() As Date, _
                                       ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                       ByRef afLow() As Single, ByRef afClose() As Single, _
                                       ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                                       ByVal nNumBars As Integer, ByRef atBars() As TypeBarInfo)
        Dim i As Integer

        ' Reusing an array of the right length overwrites each field of every existing element in
        ' place.
        If atBars Is Nothing OrElse atBars.Length <> nNumBars Then ReDim atBars(nNumBars - 1)
        For i = 0 To nNumBars - 1
            atBars(i).dDate = adDate(i)
            atBars(i).tQuote.fOpen = afOpen(i)
            atBars(i).tQuote.fHigh = afHigh(i)
            atBars(i).tQuote.fLow = afLow(i)
            atBars(i).tQuote.fClose = afClose(i)
            atBars(i).tQuote.fVolume = afVolume(i)
            atBars(i).tQuote.fOpenInt = afOpenInt(i)
        Next i
    End Sub

    ''' <summary>
    ''' Binary search for dDate in bars sorted by ascending date. With bExactMatch true a missing
    ''' date gives a negative number; otherwise it gives the index of the next later bar, or the
    ''' last index when dDate is after every bar.
    ''' </summary>
    Public Function FindBarInfo(ByVal atBars() As TypeBarInfo, ByVal nNumBars As Integer, ByVal dDate As Date, _
                                ByVal bExactMatch As Boolean) As Integer
        Dim n As Integer

        ' A negative result is the bitwise complement of the index where dDate would be inserted.
        n = Array.BinarySearch(atBars, dDate)
        If n < 0 Then
            If Not bExactMatch Then
                ' For dates Jan 2, Jan 3 and Jan 5, searching Jan 4 returns the complement of 2;
                ' Not turns it back to 2, which is the Jan 5 bar.
                n = Not n
                ' Searching past the end, such as Jan 6 in that list, gives 3, which equals
                ' nNumBars and is clamped to 2, the last bar.
                If n >= nNumBars Then n = nNumBars - 1
            End If
        End If

        Return n
    End Function

    ''' <summary>
    ''' Same search as the overload above but over a plain date array; matches compare full date and
    ''' time, so a date with a time part does not equal the same day at midnight.
    ''' </summary>
    Public Function FindBarInfo(ByVal adDate() As Date, ByVal nNumBars As Integer, ByVal dDate As Date, _
                                ByVal bExactMatch As Boolean) As Integer
        Dim n As Integer

        ' adDate must be sorted in ascending order, or the result of the binary search is
        ' undefined.
        n = Array.BinarySearch(adDate, dDate)
        If n < 0 Then
            If Not bExactMatch Then
                n = Not n
                If n >= nNumBars Then n = nNumBars - 1
            End If
        End If

        Return n
    End Function

    ' Thread-safe. Windows names the zone "Eastern Standard Time", the tz database "America/New_York".
    Friend moEasternTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(If(Environment.OSVersion.Platform = PlatformID.Unix, "America/New_York", "Eastern Standard Time"))

    ''' <summary>
    ''' Keys that differ only in letter case, under the current culture, share one entry; each value
    ''' is a Date.
    ''' </summary>
    Friend gcolDownloadFailures As New Dictionary(Of String, Date)(StringComparer.CurrentCultureIgnoreCase)

    ''' <summary>
    ''' Uses the US Eastern zone, which covers both standard and daylight time,
    ''' so the offset from UTC is five hours in winter and four in summer.
    ''' </summary>
    Public Function EasternTime(ByVal dDate As Date) As Date

        Return TimeZoneInfo.ConvertTime(dDate, moEasternTimeZone)
    End Function

    ''' <summary>
    ''' Reads dDate as Eastern wall-clock time and returns the same instant in the machine's local
    ''' zone. dDate should have Unspecified kind, as the library rejects a Local or Utc kind that
    ''' disagrees with the Eastern source zone.
    ''' </summary>
    Public Function LocalTimeFromEasternTime(ByVal dDate As Date) As Date

        Return TimeZoneInfo.ConvertTime(dDate, moEasternTimeZone, TimeZoneInfo.Local)
    End Function

    ''' <summary>
    ''' Moves a Saturday or Sunday to the nearest weekday in the chosen direction: with bNext a
    ''' Saturday becomes the following Monday, without it the preceding Friday. A weekday is
    ''' returned unchanged, and the time of day is kept.
    ''' </summary>
    Public Function MakeWeekdayDate(ByVal dDate As Date, ByVal bNext As Boolean) As Date
        Dim nSign As Integer = CInt(IIf(bNext, 1, -1))

        ' The loop runs at most twice, for example Saturday to Sunday to Monday when moving
        ' forward.
        While dDate.DayOfWeek = DayOfWeek.Saturday Or _
              dDate.DayOfWeek = DayOfWeek.Sunday
            dDate = dDate.AddDays(nSign)
        End While
        Return dDate
    End Function

    ''' <summary>
    ''' Always moves at least one day, then skips any weekend forward, so a Friday gives the next
    ''' Monday and a Saturday also gives Monday.
    ''' </summary>
    Public Function NextWeekdayDate(ByVal dDate As Date) As Date
        dDate = dDate.AddDays(1)
        Return MakeWeekdayDate(dDate, True)
    End Function

    ''' <summary>
    ''' Steps nNumDays weekdays forward, or backward when negative, counting only Monday to Friday;
    ''' for example Friday with 1 gives Monday, and Monday with -1 gives Friday. With nNumDays zero
    ''' the input is returned unchanged, even if it falls on a weekend.
    ''' </summary>
    Public Function NextWeekdayDate(ByVal dDate As Date, ByVal nNumDays As Integer) As Date
        Dim nSign As Integer = Math.Sign(nNumDays)
        Dim dNewDate As Date

        ' The sign is saved before the count is made positive, so the loop counts down while each
        ' step moves in the original direction.
        nNumDays = Math.Abs(nNumDays)
        dNewDate = dDate
        While nNumDays > 0
            dNewDate = dNewDate.AddDays(nSign)
            ' Each single-day step is pushed past any weekend in the same direction, so every pass
            ' of the loop lands on a weekday.
            dNewDate = MakeWeekdayDate(dNewDate, nSign > 0)
            nNumDays -= 1
        End While

        Return dNewDate
    End Function

    ''' <summary>
    ''' Sends a message through CUtility.SafeSendEmail; sLastError is passed but never read
    ''' afterward, so callers get no report of the outcome.
    ''' </summary>
    Public Sub Email(ByVal sSubject As String, ByVal sBody As String)
        Dim sLastError As String

        ' The error-text variable exists only to fill SafeSendEmail's third parameter.
        Call CUtility.SafeSendEmail(sSubject, sBody, sLastError)
    End Sub

    ''' <summary>
    ''' Builds the display label for a timeframe offset, for example 0 gives "Current", 2 gives
    ''' "Current +2" and -3 gives "Current -3", the minus coming from the number itself.
    ''' GetTimeframe reads these labels back.
    ''' </summary>
    Public Function InitTimeFrame(ByVal nTimeFrame As Integer) As String
        If nTimeFrame = 0 Then
            InitTimeFrame = TL("Current")
        ElseIf nTimeFrame > 0 Then
            ' The plus sign is added only for positive offsets, so every non-zero label has
            ' exactly one sign before its number.
            InitTimeFrame = TL("Current +%1", nTimeFrame)
        Else
            InitTimeFrame = TL("Current %1", nTimeFrame)
        End If
    End Function

    ''' <summary>
    ''' Turns a label made by InitTimeFrame back into its offset, for example "Current -3" gives -3
    ''' and "Current +2" gives 2.
    ''' </summary>
    Public Function GetTimeframe(ByVal sTimeframe As String) As Integer
        Dim nTimeframe As Integer

        ' Zero is recognised from the word CURRENT or from its translated form, in any letter
        ' case.
        If sTimeframe.ToUpper = "CURRENT" OrElse String.Compare(sTimeframe, TL("Current"), True) = 0 Then
            nTimeframe = 0
        Else
            ' The size of the offset is taken from the last character alone, so the round trip
            ' with InitTimeFrame holds for offsets from -9 to 9; a label ending in a non-digit
            ' makes CInt raise an error.
            nTimeframe = CInt(sTimeframe.Substring(sTimeframe.Length - 1))
            ' The sign comes from whether the text contains a minus anywhere, not from where the
            ' minus sits.
            If sTimeframe.Contains("-") Then nTimeframe = -1 * nTimeframe
        End If
        Return nTimeframe
    End Function

    ''' <summary>
    ''' Typed alternatives to IIf: the overload is picked at compile time from the argument types,
    ''' so the result needs no cast from Object. As with IIf, both values are evaluated before the
    ''' call, whatever the condition.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal nTrue As Integer, ByVal nFalse As Integer) As Integer
        If bCondition Then Return nTrue Else Return nFalse
    End Function
    Public Function TIIf(ByVal bCondition As Boolean, ByVal nTrue As Long, ByVal nFalse As Long) As Long
        If bCondition Then Return nTrue Else Return nFalse
    End Function
    Public Function TIIf(ByVal bCondition As Boolean, ByVal fTrue As Single, ByVal fFalse As Single) As Single
        If bCondition Then Return fTrue Else Return fFalse
    End Function
    Public Function TIIf(ByVal bCondition As Boolean, ByVal dTrue As Double, ByVal dFalse As Double) As Double
        If bCondition Then Return dTrue Else Return dFalse
    End Function
    Public Function TIIf(ByVal bCondition As Boolean, ByVal bTrue As Boolean, ByVal bFalse As Boolean) As Boolean
        If bCondition Then Return bTrue Else Return bFalse
    End Function
    Public Function TIIf(ByVal bCondition As Boolean, ByVal sTrue As String, ByVal sFalse As String) As String
        If bCondition Then Return sTrue Else Return sFalse
    End Function
    ''' <summary>
    ''' The DateTime overload returns the chosen value with its Kind kept as it was.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal dTrue As System.DateTime, ByVal dFalse As System.DateTime) As System.DateTime
        If bCondition Then Return dTrue Else Return dFalse
    End Function
    ''' <summary>
    ''' Color is a structure, so the chosen color is returned as a value and the other is ignored.
    ''' </summary>
    Public Function TIIf(ByVal bCondition As Boolean, ByVal oTrue As System.Drawing.Color, ByVal oFalse As System.Drawing.Color) As System.Drawing.Color
        If bCondition Then Return oTrue Else Return oFalse
    End Function

End Module
