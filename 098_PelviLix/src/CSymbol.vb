' Wraps one market symbol as a row in the DAO symbols database, plus focus-list, confirm-list,
' joined and path recordsets, and serves and updates its fields through the LandeBex interface.
' SetSymbolInternal is the hub: it closes earlier recordsets, settles the symbol type (searching
' all ten listed types when none was set through SymType just before), opens the type's table,
' seeks the symbol, sets the In* flags and caches name, exchange, country and price figures. Reads
' take the first source whose bar-delimited field list names the field and fall back to typed
' defaults, while writes go to every loaded source that holds it. BeginUpdate and EndUpdate
' bracket a batch so single writes skip their own Edit and Update.
Imports System.Runtime.InteropServices
Imports CallaRo

Public Class CSymbol
    Implements CallaRo.LandeBex
    Implements IDisposable


    ''' <summary>
    ''' Error numbers raised by this class are offset from vbObjectError so they stay apart from
    ''' system errors; field-not-found is the base and invalid-field-type the next number.
    ''' </summary>
    Const ERROR_BASE As Integer = vbObjectError + 2000
    Const ERROR_FIELD_NOT_FOUND As Integer = ERROR_BASE
    Const ERROR_INVALID_FIELD_TYPE As Integer = ERROR_BASE + 1

    ''' <summary>
    ''' Symbol types in the order LookupDBSymbol and FindSymbol try them; mnNumSymbolTypes bounds
    ''' both loops and must match the array length set in New.
    ''' </summary>
    Private manSymbolTypes() As enuSymbolType
    Private mnNumSymbolTypes As Short

    ''' <summary>
    ''' One recordset per source; each is Nothing when closed, and its matching mbIn* flag tells
    ''' whether it sits on this symbol's row.
    ''' </summary>
    Private mrsFocusList As dao.Recordset
    Private mrsConfirmList As dao.Recordset
    Private mrsDatabase As dao.Recordset
    Private mrsJoined As dao.Recordset
    Private mrsPaths As dao.Recordset
    Private masTables() As String

    ''' <summary>
    ''' Each flag is True only while its recordset is positioned on a row for msSymbol;
    ''' CloseRecordsets clears all of them, and every read and write checks these before touching a
    ''' recordset.
    ''' </summary>
    Private mbInFocusList As Boolean
    Private mbInConfirmList As Boolean
    Private mbInDatabase As Boolean
    Private mbInJoined As Boolean
    Private mbInPaths As Boolean
    Private mbFocusListOpen As Boolean

    ''' <summary>
    ''' Field names of each source, upper-cased and wrapped in bars, such as |SYMBOL|NAME|; lookups
    ''' search for |FIELD| so TYPE never matches inside FUTURESUBTYPE.
    ''' </summary>
    Private msDatabaseFields As String
    Private msFocusListFields As String
    Private msConfirmListFields As String
    Private msPathsFields As String
    Private msJoinedFields As String


    Private msSymbol As String = "" 'the symbol that the user is specifying
    Private msDisplaySymbol As String = String.Empty

    Private msName As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private msMainExchange As String = ""
    Private msExchangeAll As String = "" 'Meta routes: ASXX/LSEX
    Private msBrokerRoute As String = "" 'Broker only routing. Usually the same as the exchange, except for ASX/LSE.
    ''' <summary>
    ''' Stays -1 until a symbol is loaded; 0 means the type is unknown and makes SetSymbolInternal
    ''' search all types.
    ''' </summary>
    Private mnSymbolType As enuSymbolType = -1

    Private mdEarningsDate As Date
    Private mfConsensusEstimate As Single
    ''' <summary>
    ''' Values cached by SetCommonFields when a symbol loads and returned by the LandeBex
    ''' properties; SetDouble also refreshes margin, price factor, lot size and typical price.
    ''' </summary>
    Private msCommodity As String = ""
    Private mdPriceFactor As Double
    Private mdLotSize As Double
    Private mdMargin As Double
    Private mfTypicalPrice As Single
    Private mdFirstNoticeDate As Date
    Private mdPip As Double
    Private mdTickSize As Double
    Private mdSpread As Double
    Private mdLeverage As Double
    Private mdCurrencyRate As Double
    Private mnCurrencyIndicator As enuGlobalCurrencyIndicator


    ''' <summary>
    ''' Table name for the current type, from GetSymTable; SetInDatabaseFlag opens this table.
    ''' </summary>
    Private msTable As String
    ''' <summary>
    ''' One-shot flag armed by the SymType setter: the next SetSymbolInternal keeps the type when it
    ''' is set and clears it, otherwise zeroes the type and searches.
    ''' </summary>
    Private mbTypeSet As Boolean
    ''' <summary>
    ''' True between a BeginUpdate that opened an edit and EndUpdate; while set, SetField,
    ''' SetDBField, CopyFields and SetConfirmField neither call Edit nor Update, so the batch
    ''' commits once.
    ''' </summary>
    Private mbEditing As Boolean


    Public moStackTrace As System.Diagnostics.StackTrace
    ''' <summary>
    ''' Client tag passed with the last SetSymbolInternal call, read back through the Friend Client
    ''' property.
    ''' </summary>
    Private msClient As String = String.Empty

    ''' <summary>
    ''' The ten types are stored in search order, so a symbol held in both Stocks and Funds is found
    ''' as a stock, because the stock type comes first.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        mnNumSymbolTypes = 10
        ReDim manSymbolTypes(mnNumSymbolTypes - 1)
        manSymbolTypes(0) = enuSymbolType.knSymTypeStock
        manSymbolTypes(1) = enuSymbolType.knSymTypeOption
        manSymbolTypes(2) = enuSymbolType.knSymTypeIndex
        manSymbolTypes(3) = enuSymbolType.knSymTypeFund
        manSymbolTypes(4) = enuSymbolType.knSymTypeFuture
        manSymbolTypes(5) = enuSymbolType.knSymTypeIndt
        manSymbolTypes(6) = enuSymbolType.knSymtypeSpreadStock
        manSymbolTypes(7) = enuSymbolType.knSymTypeFutureSpread
        manSymbolTypes(8) = enuSymbolType.knSymTypeCompositeIndicator
        manSymbolTypes(9) = enuSymbolType.knSymTypeForex

        mbFocusListOpen = False
    End Sub

    ''' <summary>
    ''' Closes every recordset and tells the runtime not to finalize this instance.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        CloseRecordsets(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns the instance to an empty state: recordsets closed, symbol blank, type 0 with the
    ''' one-shot type flag cleared, and the editing flag dropped.
    ''' </summary>
    Public Sub Reset()

        CloseRecordsets(True)
        msSymbol = ""
        msDisplaySymbol = String.Empty
        mnSymbolType = 0
        mbTypeSet = False
        mbEditing = False

    End Sub

    ''' <summary>
    ''' Closes all recordsets and clears every membership flag, so later reads fall back to defaults
    ''' and writes do nothing until a symbol is loaded again.
    ''' </summary>
    Private Sub CloseRecordsets(ByVal bRemoveReference As Boolean)

        CloseRecordsetsObjects()
        mbInFocusList = False
        mbInConfirmList = False
        mbInDatabase = False
        mbInJoined = False
        mbInPaths = False

    End Sub

    ''' <summary>
    ''' Each recordset is closed and released only when open, so a second call or a call before any
    ''' load does nothing.
    ''' </summary>
    Private Sub CloseRecordsetsObjects()

        If Not (mrsFocusList Is Nothing) Then
            mrsFocusList.Close()
            mrsFocusList = Nothing
        End If
        If Not (mrsConfirmList Is Nothing) Then
            mrsConfirmList.Close()
            mrsConfirmList = Nothing
        End If
        If Not (mrsDatabase Is Nothing) Then
            mrsDatabase.Close()
            mrsDatabase = Nothing
        End If
        If Not (mrsJoined Is Nothing) Then
            mrsJoined.Close()
            mrsJoined = Nothing
        End If
        If Not (mrsPaths Is Nothing) Then
            mrsPaths.Close()
            mrsPaths = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Reads the name from the database, joined or path sources, never from the focus list.
    ''' </summary>
    Public Function Name() As String

        Name = GetDBFieldString("name")

    End Function
    ''' <summary>
    ''' Blank or whitespace-only formats become ?, so callers always get a non-empty string.
    ''' </summary>
    Public Function Format() As String

        Format = GetDBFieldString("format")
        If Trim$(Format) = "" Then Format = "?"

    End Function
    ''' <summary>
    ''' GetDBField sends the PATH field only to the path source and prefixes the symbol directory
    ''' when the path's index is negative.
    ''' </summary>
    Public Function PathName() As String

        PathName = GetDBFieldString("Path")

    End Function

    ''' <summary>
    ''' Index of the data source path, read from the source field of the symbol's row.
    ''' </summary>
    Public Function PathIndex() As Short

        PathIndex = GetDBFieldShort("source")

    End Function

    ''' <summary>
    ''' Uses the Country and Exchange properties, so empty values are replaced by the
    ''' goTradePeriodMgr defaults before the reference is requested.
    ''' </summary>
    Public Function TPObject(nPeriodicity As enuPeriodicity, nCompression As Short) As INSTradePeriodPC
        Return goTradePeriodMgr.GetReference(Symbol, Country, Exchange, nPeriodicity, nCompression, 0, Nothing)
    End Function

    '- 012005
    Public Function LookupDBSymbol(ByVal sSymbol As String, ByRef sCountry As String, _
                                    ByRef sExchange As String, ByRef nSymbolType As enuSymbolType, _
                                    ByRef sName As String, ByVal bSymbolsDBOnly As Boolean) As Boolean

        ' Tries each type in search order and stops at the first hit, filling the ByRef outputs
        ' only then; with nothing found they keep the caller's values and False is returned.
        Dim nIndex As Integer
        Dim bFound As Boolean

        bFound = False
        For nIndex = 0 To mnNumSymbolTypes - 1

            ' Setting SymType right before a load makes SetSymbolInternal keep this type instead
            ' of starting its own search.
            SymType = manSymbolTypes(nIndex)

            ' Symbols-database-only mode opens the type's table and seeks the key directly,
            ' skipping the focus list and the cached-field refresh that SetSymbolInternal does.
            If bSymbolsDBOnly Then
                mrsDatabase = Nothing
                msTable = CSymbol.GetSymTable(sSymbol, manSymbolTypes(nIndex))
                msSymbol = sSymbol
                SetInDatabaseFlag()
            Else
                SetSymbolInternal(sSymbol, "CSymbol.LookupDBSymbol", False)
            End If

            ' Outside symbols-database-only mode a focus-list hit also counts as found.
            If InDatabase Or (bSymbolsDBOnly = False And InFocusList) Then
                ' Futures and forex share the Futures table, so the row's FutureSubType field
                ' gives the type reported to the caller.
                If (manSymbolTypes(nIndex) = enuSymbolType.knSymTypeFuture) Or (manSymbolTypes(nIndex) = enuSymbolType.knSymTypeForex) Then
                    nSymbolType = CType(GetDBFieldShort("FutureSubType"), enuSymbolType)
                Else
                    nSymbolType = SymType
                End If
                sCountry = Country
                sExchange = Exchange
                sName = Name()
                bFound = True
                Exit For
            End If

        Next

        LookupDBSymbol = bFound

    End Function
    ''' <summary>
    ''' Reset clears msSymbol first, so SetSymbol's same-symbol shortcut cannot skip the load, and
    ''' the type set just after it is kept by that load.
    ''' </summary>
    Public Sub Initialize(ByRef tSymbolInfo As CallaRo.tSymbol, ByVal sClient As String)

        Reset()
        SymType = tSymbolInfo.nSymbolType
        SetSymbol(tSymbolInfo.sSymbol, sClient)

    End Sub
    ''' <summary>
    ''' Central load: closes earlier recordsets, settles the type, opens the type's table and seeks
    ''' the symbol, then refreshes cached fields. An empty symbol just resets the instance.
    ''' </summary>
    Private Sub SetSymbolInternal(ByVal sSymbol As String, ByVal sClient As String, ByVal bAddReference As Boolean)

        msClient = sClient
        If sSymbol = String.Empty Then Reset() : Exit Sub

        CloseRecordsets(bAddReference)
        msSymbol = sSymbol
        msDisplaySymbol = String.Empty
        mbFocusListOpen = False

        ' Consumes the one-shot flag: a type set through SymType survives this call, otherwise the
        ' type is zeroed so it is rediscovered below.
        If mbTypeSet = False Then
            mnSymbolType = 0
        Else
            mbTypeSet = False
        End If

        If mbFocusListOpen Then
            mrsFocusList.Seek("=", sSymbol)
            mbInFocusList = Not mrsFocusList.NoMatch
            If mbInFocusList Then
                mnSymbolType = CInt(mrsFocusList.Fields("type").Value)
            End If
        Else
            mbInFocusList = False
            mbInConfirmList = False
        End If

        ' Unknown type: FindSymbol walks all types, each time re-entering this method with SymType
        ' set, so the inner calls keep their type and do not search again as long as it is
        ' non-zero. Its side effects on msSymbol and msTable are then cleared.
        If mnSymbolType = 0 Then

            msSymbol = sSymbol
            FindSymbol(sSymbol)
            msSymbol = String.Empty
            msTable = String.Empty

        End If

        ' No type found in any table or list: the instance keeps an empty symbol and mbInDatabase
        ' stays False.
        If mnSymbolType = 0 Then
            msSymbol = String.Empty
            Exit Sub
        End If

        ' The table is computed from the settled type, which FindSymbol may have replaced with a
        ' FutureSubType value.
        msTable = GetSymTable(sSymbol, mnSymbolType)

        msSymbol = sSymbol
        Call SetInDatabaseFlags()

        ' AllSpreads holds both spread kinds: when the row's SymbolType differs from stock spread,
        ' the symbol is treated as a future spread.
        If mnSymbolType = enuSymbolType.knSymtypeSpreadStock AndAlso mbInDatabase Then
            Dim nSymbolType As enuSymbolType
            nSymbolType = CType(GetFieldInteger("SymbolType"), enuSymbolType)
            If nSymbolType <> mnSymbolType Then mnSymbolType = enuSymbolType.knSymTypeFutureSpread
        End If

        ' Found in the focus list but not under this type in the database: a separate CSymbol
        ' searches the symbols database across all types, and on a hit this instance reopens the
        ' right table; after CloseRecordsets the SetField calls reach only the database row.
        If mbInFocusList And Not mbInDatabase Then
            Dim symCheck As New CSymbol
            ' The lookup fills msCountry, msExchange and mnSymbolType directly through ByRef.
            If symCheck.LookupDBSymbol(msSymbol, msCountry, msExchange, mnSymbolType, vbNullString, True) Then
                msTable = GetSymTable(msSymbol, mnSymbolType)
                CloseRecordsets(True)
                Call SetInDatabaseFlags()
                SetField("Country", msCountry)
                SetField("ExchangeName", msExchange)
                SetField("Type", mnSymbolType)
            End If
            symCheck.Dispose()
        End If

        ' Cached name, exchange, country and price figures: a symbol that no source holds keeps
        ' their defaults.
        SetCommonFields()


    End Sub

    ''' <summary>
    ''' Seeks the paths recordset by index; an unknown index gets a new row with the given path and
    ''' a count of 0, then the symbol's source field points to that index. mrsPaths must be open
    ''' with an index set, or Seek fails.
    ''' </summary>
    Public Sub SetDataSource(ByVal nPathIndex As Short, ByVal sPathName As String)

        mrsPaths.Seek("=", nPathIndex)
        If mrsPaths.NoMatch Then
            mrsPaths.AddNew()
            mrsPaths.Fields("[Index]").Value = nPathIndex
            mrsPaths.Fields("[Path]").Value = sPathName
            mrsPaths.Fields("[Count]").Value = 0
            mrsPaths.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
            mbInPaths = True
        End If
        SetDBField("source", nPathIndex)


    End Sub

    ''' <summary>
    ''' The path flag reads mbInDatabase, so the database flag is set first.
    ''' </summary>
    Private Sub SetInDatabaseFlags()

        Call SetInDatabaseFlag()
        Call SetInJoinedFlag()
        Call SetInPathsFlag()

    End Sub
    ''' <summary>
    ''' Opens a fresh table-type recordset on msTable each time; the field-name list is built even
    ''' when the seek misses, and mbInDatabase reports the NoMatch result. msTable must name a table
    ''' with a PrimaryKey index on the symbol.
    ''' </summary>
    Private Sub SetInDatabaseFlag()

        Dim dbField As dao.Field

        mbInDatabase = False
        If msSymbol = "" Then
            Exit Sub
        End If
        ' The symbol's row of its table in the symbols database, sought by its key, and the names
        ' of the table's fields between bars
        mrsDatabase = goGlobals.gdbSymbols.OpenRecordset(msTable, dao.RecordsetTypeEnum.dbOpenTable)
        mrsDatabase.Index = "PrimaryKey"
        mrsDatabase.Seek("=", msSymbol)
        msDatabaseFields = "|"
        For Each dbField In mrsDatabase.Fields
            msDatabaseFields &= UCase$(dbField.Name) & "|"
        Next
        mbInDatabase = Not mrsDatabase.NoMatch

    End Sub

    Private Sub SetInJoinedFlag()



    End Sub

    Private Sub SetInPathsFlag()

        mbInPaths = False
        If msSymbol = "" Or Not mbInDatabase Then
            Exit Sub
        End If

        mbInPaths = False

    End Sub


    ''' <summary>
    ''' Tries every type in search order through SetSymbolInternal and stops at the first that finds
    ''' the symbol in the database or focus list; future and forex hits take their type from
    ''' FutureSubType. On a miss the type is set to 0 and False is returned.
    ''' </summary>
    Public Function FindSymbol(ByVal sSymbol As String) As Boolean

        Dim nIndex As Integer

        For nIndex = 0 To mnNumSymbolTypes - 1
            SymType = manSymbolTypes(nIndex)
            SetSymbolInternal(sSymbol, "CSymbol.FindSymbol", False)
            If StrComp(msSymbol, sSymbol, CompareMethod.Text) = 0 Then
                msTable = GetSymTable(sSymbol, manSymbolTypes(nIndex))
            End If
            If mbInDatabase Or mbInFocusList Then
                If (manSymbolTypes(nIndex) = enuSymbolType.knSymTypeFuture) Or (manSymbolTypes(nIndex) = enuSymbolType.knSymTypeForex) Then
                    mnSymbolType = CType(GetDBFieldShort("FutureSubType"), enuSymbolType)
                End If
                Return True
            End If
        Next
        mnSymbolType = 0
        Return False

    End Function

    ''' <summary>
    ''' Loads the symbol under the given type and, when its row is missing, adds one with name,
    ''' exchange and country, using goTradePeriodMgr defaults for blank or whitespace-only exchange
    ''' and country. Returns True only when a row was added.
    ''' </summary>
    Public Function AddNew(ByVal sSymbol As String, ByVal sName As String, ByVal nType As enuSymbolType, ByVal sExchange As String, ByVal sCountry As String) As Boolean

        SymType = nType
        SetSymbolInternal(sSymbol, "CSymbol.AddNew", False)

        ' With an empty symbol Reset leaves no table recordset, and the method stops with False.
        If mrsDatabase Is Nothing Then
            AddNew = False
            Exit Function
        End If
        If Not InDatabase Then
            mrsDatabase.AddNew()
            mrsDatabase.Fields("symbol").Value = sSymbol
            mrsDatabase.Fields("name").Value = sName
            If Len(Trim$(sExchange)) > 0 Then
                mrsDatabase.Fields("ExchangeName").Value = sExchange
            Else
                mrsDatabase.Fields("ExchangeName").Value = goTradePeriodMgr.DefaultExchange
            End If
            If Len(Trim$(sCountry)) > 0 Then
                mrsDatabase.Fields("Country").Value = sCountry
            Else
                mrsDatabase.Fields("Country").Value = goTradePeriodMgr.DefaultCountry
            End If
            mrsDatabase.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
            AddNew = True
        Else
            AddNew = False
        End If

        ' Reloads under the same type so the new or existing row becomes current and the flags and
        ' cached fields match it.
        msSymbol = ""
        SymType = nType
        SetSymbolInternal(sSymbol, "CSymbol.AddNew", True)

    End Function
    ''' <summary>
    ''' Reloads the current symbol; as SymType is not set first, the type is zeroed and found again
    ''' by searching, and an empty symbol resets the instance.
    ''' </summary>
    Public Sub ReQuery()

        CloseRecordsets(True)
        SetSymbolInternal(msSymbol, "CSymbol.ReQuery", True)

    End Sub

    '- 3/2006
    Public Function GetFieldDate(ByVal sField As String) As Date
        ' Typed field readers: GetField checks the focus list before the database sources and
        ' returns a type default when no source holds the field.
        Return DirectCast(GetField(sField, dao.DataTypeEnum.dbDate), Date)
    End Function
    Public Function GetFieldString(ByVal sField As String) As String
        Return DirectCast(GetField(sField, dao.DataTypeEnum.dbText), String)
    End Function
    Public Function GetFieldShort(ByVal sField As String) As Short
        ' Short and integer readers rely on implicit conversion of the returned object, so a value
        ' too large for the target type raises an overflow.
        Return GetField(sField, dao.DataTypeEnum.dbInteger)
    End Function
    Public Function GetFieldInteger(ByVal sField As String) As Integer
        Return GetField(sField, dao.DataTypeEnum.dbLong)
    End Function
    Public Function GetFieldDouble(ByVal sField As String) As Double
        Return GetField(sField, dao.DataTypeEnum.dbDouble)
    End Function
    Public Function GetFieldSingle(ByVal sField As String) As Single
        Return GetField(sField, dao.DataTypeEnum.dbSingle)
    End Function
    Public Function GetFieldBoolean(ByVal sField As String) As Boolean
        Return DirectCast(GetField(sField, dao.DataTypeEnum.dbBoolean), Boolean)
    End Function


    ''' <summary>
    ''' Writes one value to every loaded source that holds the field: focus list, joined, then
    ''' database. Signal fields are masked, zero in _ADV and _BARS fields becomes NULL, and writing
    ''' a _TYPE field can rewrite its signal field. Failures are logged, never thrown.
    ''' </summary>
    Public Sub SetField(ByVal sField As String, ByVal vValue As Object)
        '3/9/2017
        Try
            Dim vMaskedValue As Object

            Dim sFieldSig As String
            Dim sFieldUC As String


            sFieldUC = "|" & UCase$(sField) & "|"
            ' InStr returns a position, so any non-zero position counts as True; a name containing
            ' _SIG anywhere sends the integer value through MaskSignal.
            If InStr(sFieldUC, "_SIG") Then
                vMaskedValue = MaskSignal(CInt(vValue), 0)
            Else
                vMaskedValue = vValue
            End If

            'For _ADV columns, store NULL instead of zero (ZeroNull)
            If InStr(sFieldUC, "_ADV") Then
                ' Example: writing 0 to a field named X_ADV stores NULL, while 5 is stored as 5; a
                ' value CInt cannot convert ends in the handler below.
                If CInt(vMaskedValue) = 0 Then vMaskedValue = DBNull.Value
            End If

            If InStr(sFieldUC, "_BARS") Then
                If CInt(vMaskedValue) = 0 Then vMaskedValue = DBNull.Value
            End If


            ' A _TYPE field has a signal field named from the same period prefix plus SIG, read
            ' here before deciding whether to rewrite it.
            If InStr(sFieldUC, "_TYPE") Then
                Dim sFieldRoot As String
                Dim nPeriodicity As enuPeriodicity
                Dim nCompression As Short

                'Signals
                CPeriod.DeductPrefix(sField, nPeriodicity, nCompression, sFieldRoot)
                sFieldSig = UCase$(CPeriod.FieldPrefix(nPeriodicity, nCompression)) & "SIG"
                Dim nSig As Integer = CInt(GetFieldInteger(sFieldSig))
                'check if previous signal exists and was explicitly disabled (-10). manually reenable signal if so
                If nSig = -10 And CBool(vValue) = True Then
                    ' -1 becomes -8 and 1 becomes -7; any other non-zero value leaves nSig at -10,
                    ' which is still written back below.
                    Select Case CInt(vValue)
                        Case -1
                            nSig = -8
                        Case 1
                            nSig = -7
                    End Select
                    ' The signal goes to the focus list directly and to the database through
                    ' SetDBField, inside the current batch edit when one is open.
                    If Me.InFocusList Then
                        If InStr(msFocusListFields, sFieldSig) Then
                            If mbEditing = True Then
                                mrsFocusList.Fields(sFieldSig).Value = nSig
                            Else
                                mrsFocusList.Edit()
                                mrsFocusList.Fields(sFieldSig).Value = nSig
                                mrsFocusList.Update()
                            End If
                        End If
                    End If

                    SetDBField(sFieldSig, nSig)
                End If

            End If

            ' Each store is written only if its field list holds the bar-wrapped name; outside a
            ' batch each write is a complete Edit and Update of that row.
            If mbInFocusList And Not (mrsFocusList Is Nothing) Then
                If InStr(msFocusListFields, sFieldUC) Then
                    If mbEditing = False Then mrsFocusList.Edit()
                    ' Memo and long binary fields get AppendChunk for real values and a direct
                    ' assignment for NULL or Nothing.
                    If mrsFocusList.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary Or _
                    mrsFocusList.Fields(sField).Type = dao.DataTypeEnum.dbMemo Then
                        If vMaskedValue Is Nothing OrElse vMaskedValue Is DBNull.Value Then
                            mrsFocusList.Fields(sField).Value = vMaskedValue
                        Else
                            mrsFocusList.Fields(sField).AppendChunk(vMaskedValue)
                        End If
                    Else
                        mrsFocusList.Fields(sField).Value = vMaskedValue
                    End If
                    If mbEditing = False Then mrsFocusList.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
                End If
            End If

            If mbInJoined And Not (mrsJoined Is Nothing) Then
                If InStr(msJoinedFields, sFieldUC) Then
                    If mbEditing = False Then mrsJoined.Edit()
                    If mrsJoined.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary Or _
                        mrsJoined.Fields(sField).Type = dao.DataTypeEnum.dbMemo Then
                        If vMaskedValue Is Nothing OrElse vMaskedValue Is DBNull.Value Then
                            mrsJoined.Fields(sField).Value = vMaskedValue
                        Else
                            mrsJoined.Fields(sField).AppendChunk(vMaskedValue)
                        End If
                    Else
                        mrsJoined.Fields(sField).Value = vMaskedValue
                    End If
                    If mbEditing = False Then mrsJoined.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
                End If
            End If

            ' The database row is written last, through SetDBField, which applies its own field
            ' check and edit handling.
            SetDBField(sField, vMaskedValue)
        Catch ex As Exception

            ' The COM error code that the log labels as a deleted record is only logged; every
            ' other failure is logged and reported with the field and value, and the caller sees
            ' no exception.
            If TypeOf ex Is COMException AndAlso CType(ex, COMException).ErrorCode = -2146825121 Then
                Call modOTError.Log("{0} - CSymbol.SetField({1}): Record deleted error - {2} (handled).", msSymbol, sField, CType(ex, COMException).ErrorCode)
            Else
                modOTError.Log(msSymbol + ": " + ex.Message)
                modOTError.Report("Problem encountered setting value for field = " & sField & vbCrLf & "with value = " & modDBUtils.ScreenForNull(vValue, "<NULL>"))
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Database-only readers skip the focus list. The type passed only sets the default for a
    ''' missing field or row, since ConvertNull takes the real type from the recordset.
    ''' </summary>
    Public Function GetDBFieldDate(ByVal sField As String) As Date
        Return DirectCast(GetDBField(sField, dao.DataTypeEnum.dbDate), Date)
    End Function
    Public Function GetDBFieldString(ByVal sField As String) As String
        Return DirectCast(GetDBField(sField, dao.DataTypeEnum.dbText), String)
    End Function
    Public Function GetDBFieldShort(ByVal sField As String) As Short
        Return GetDBField(sField, dao.DataTypeEnum.dbInteger)
    End Function
    Public Function GetDBFieldInteger(ByVal sField As String) As Integer
        Return GetDBField(sField, dao.DataTypeEnum.dbLong)
    End Function
    Public Function GetDBFieldSingle(ByVal sField As String) As Single
        Return GetDBField(sField, dao.DataTypeEnum.dbInteger)
    End Function
    Public Function GetDBFieldDouble(ByVal sField As String) As Double
        Return GetDBField(sField, dao.DataTypeEnum.dbInteger)
    End Function
    Public Function GetDBFieldBoolean(ByVal sField As String) As Boolean
        Return DirectCast(GetDBField(sField, dao.DataTypeEnum.dbBoolean), Boolean)
    End Function


    ''' <summary>
    ''' Writes only when the symbol's database row is loaded and the table has the field; otherwise
    ''' the call does nothing. Inside a batch it only assigns, leaving Update to EndUpdate.
    ''' </summary>
    Public Sub SetDBField(ByVal sField As String, ByVal vValue As Object)

        Dim sFieldUC As String

        '3/9/2017
        sFieldUC = "|" & UCase$(sField) & "|"

        Try
            If mbInDatabase Then
                If InStr(msDatabaseFields, sFieldUC) Then
                    If mbEditing = False Then mrsDatabase.Edit()
                    If mrsDatabase.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary Or _
                       mrsDatabase.Fields(sField).Type = dao.DataTypeEnum.dbMemo Then
                        If vValue Is Nothing OrElse vValue Is DBNull.Value Then
                            mrsDatabase.Fields(sField).Value = vValue
                        Else
                            mrsDatabase.Fields(sField).AppendChunk(vValue)
                        End If
                    Else
                        mrsDatabase.Fields(sField).Value = vValue
                    End If
                    If mbEditing = False Then mrsDatabase.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
                End If
            End If

        Catch ex As Exception

            ' Errors are logged and reported, never thrown, as in SetField.
            If TypeOf ex Is COMException AndAlso CType(ex, COMException).ErrorCode = -2146825121 Then
                Call modOTError.Log("{0} - CSymbol.SetDBField({1}): Record deleted error - {2} (handled).", msSymbol, sField, CType(ex, COMException).ErrorCode)
            Else
                Call modOTError.Log(msSymbol + ": " + ex.Message)

                modOTError.Report("Problem encountered setting value for field = " & sField & vbCrLf & "with value = " & modDBUtils.ScreenForNull(vValue, "<NULL>") & vbCrLf & "Error: " & Err.Description)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' For each focus-list field, hands the focus list and the first of database, joined or paths
    ''' that also has the field to DAOCopyField, inside one Edit and Update of the focus-list row
    ''' unless a batch is open. Does nothing when the symbol is not in the focus list.
    ''' </summary>
    Public Sub CopyFields()

        Dim dbField As dao.Field
        Dim sFieldUC As String
        Dim sField As String

        If InFocusList Then
            If Not mbEditing Then mrsFocusList.Edit()
            For Each dbField In mrsFocusList.Fields
                '12/2016 - Bug fix not using the right symbol case.
                sField = UCase(dbField.Name)
                sFieldUC = "|" & UCase$(dbField.Name) & "|"
                If InDatabase And InStr(msDatabaseFields, sFieldUC) Then
                    DAOCopyField(mrsFocusList, mrsDatabase, sField, sField)
                ElseIf InJoined And InStr(msJoinedFields, sFieldUC) Then
                    DAOCopyField(mrsFocusList, mrsJoined, sField, sField)
                ElseIf InPaths And InStr(msPathsFields, sFieldUC) Then
                    DAOCopyField(mrsFocusList, mrsPaths, sField, sField)
                Else
                End If
            Next dbField
            If Not mbEditing Then mrsFocusList.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
        End If

    End Sub

    ''' <summary>
    ''' Searches focus list, database, joined and paths in that order and returns True at the first
    ''' source that has the field; InStr's position converts to True for any hit.
    ''' </summary>
    Public Function IsField(ByVal sField As String) As Boolean

        Dim bIsField As Boolean
        Dim sFieldUC As String

        sFieldUC = "|" & UCase$(sField) & "|"
        bIsField = False
        If mbInFocusList Then
            bIsField = InStr(msFocusListFields, sFieldUC)
            If bIsField Then Return bIsField
        End If
        If mbInDatabase Then
            bIsField = InStr(msDatabaseFields, sFieldUC)
            If bIsField Then Return bIsField
        End If
        If mbInJoined Then
            bIsField = InStr(msJoinedFields, sFieldUC)
            If bIsField Then Return bIsField
        End If
        If mbInPaths Then
            bIsField = InStr(msPathsFields, sFieldUC)
            If bIsField Then Return bIsField
        End If
        IsField = bIsField

    End Function

    ''' <summary>
    ''' Fills the ByRef values only for futures and forex; for other types the caller's values stay
    ''' untouched. A zero futures price factor becomes 1, and forex uses LotSize as its price
    ''' factor, with 100000 when zero.
    ''' </summary>
    Public Sub GetPriceFactorAndMargin(ByRef fPriceFactor As Double, ByRef fMargin As Double, ByRef fTypicalPrice As Double)

        Select Case mnSymbolType
            Case CallaRo.enuSymbolType.knSymTypeFuture
                fPriceFactor = GetDBFieldDouble("PFactor")
                fMargin = GetDBFieldDouble("Margin")
                If fPriceFactor = 0 Then fPriceFactor = 1
                fTypicalPrice = GetDBFieldDouble("Typical")
            Case CallaRo.enuSymbolType.knSymTypeForex

                fPriceFactor = GetDBFieldDouble("LotSize")
                If fPriceFactor = 0 Then fPriceFactor = 100000
                fMargin = GetDBFieldDouble("Margin")
                fTypicalPrice = GetDBFieldDouble("Typical")

        End Select

    End Sub

    ''' <summary>
    ''' Scales the price factor by the power of ten nearest the ratio of typical price to close.
    ''' Example: typical 1500 and close 15 give log10 of 100 = 2, so the factor is multiplied by
    ''' 100; typical 0.15 gives -2 and a multiplier of 0.01.
    ''' </summary>
    Public Function UpdatePriceFactorByTypical(ByVal dPriceFactor As Double, ByVal dTypicalPrice As Double, ByVal fClose As Single) As Double

        'Compare with data vendor data prior to updating this function.

        Dim dRoundPrice As Double

        UpdatePriceFactorByTypical = dPriceFactor
        ' Non-positive prices or a zero factor return the factor unchanged, which also keeps Log
        ' away from zero and negative arguments.
        If dTypicalPrice <= 0 Or fClose <= 0 Or dPriceFactor = 0 Then Exit Function

        dRoundPrice = Math.Log(dTypicalPrice / fClose) / Math.Log(10)

        ' Exponents round half up: a ratio of 4 gives log 0.60, Int(1.10) = 1, so the multiplier
        ' is 10; a ratio of 2 gives log 0.30, inside ±0.5, so the factor stays as is.
        If dRoundPrice > 0.5 Then
            dRoundPrice = 10 ^ Int(dRoundPrice + 0.5)
        ElseIf dRoundPrice < -0.5 Then
            ' The negative side mirrors it: log -1.6 gives Int(2.1) = 2 and a multiplier of 0.01.
            dRoundPrice = 10 ^ -Int(Math.Abs(dRoundPrice) + 0.5)
        Else
            dRoundPrice = 1
        End If

        UpdatePriceFactorByTypical = dPriceFactor * dRoundPrice

    End Function


    ''' <summary>
    ''' Opens an edit on each loaded store among focus list, confirm list and database and sets
    ''' mbEditing, so later writes only assign values. nLabel records the last step reached for the
    ''' log before the error is rethrown.
    ''' </summary>
    Public Sub BeginUpdate()

        Dim nLabel As Short

        Try

            nLabel = 1
            If InFocusList Then
                nLabel = 2
                mrsFocusList.Edit()
                mbEditing = True
            End If

            nLabel = 3
            If InConfirmList Then
                nLabel = 4
                mrsConfirmList.Edit()
                mbEditing = True
            End If

            nLabel = 5
            If InDatabase Then
                nLabel = 6
                mrsDatabase.Edit()
                mbEditing = True
            End If

        Catch ex As Exception
            modOTError.Log("BeginUpdate: Label=" & CStr(nLabel))
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Commits each store still in an edit, asks the callback to refresh the focus-list row after a
    ''' focus-list commit, and clears mbEditing. Without a prior BeginUpdate that opened an edit it
    ''' does nothing.
    ''' </summary>
    Public Sub EndUpdate()

        If Not mbEditing Then Exit Sub

        If InFocusList Then
            ' Update on a recordset with no pending edit raises an error, so each store's EditMode
            ' is checked first.
            If mrsFocusList.EditMode <> dao.EditModeEnum.dbEditNone Then
                mrsFocusList.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
                'Update visible row in Focus List when there was a change to data to this symbol
                goOTProcessCallback.frmFocusListRefreshRow(msSymbol, msCountry, msExchange, mnSymbolType)
            End If

        End If

        If InConfirmList Then
            If mrsConfirmList.EditMode <> dao.EditModeEnum.dbEditNone Then
                mrsConfirmList.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
            End If

        End If

        If InDatabase Then
            If mrsDatabase.EditMode <> dao.EditModeEnum.dbEditNone Then
                mrsDatabase.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
            End If
        End If

        mbEditing = False


    End Sub

    ''' <summary>
    ''' Returns the field's value, or the default for the field's type when the recordset is
    ''' missing, has no current row or holds NULL. The passed type is replaced by the recordset's
    ''' own field type, so it only matters when rs is Nothing; memo and long binary values are read
    ''' whole with GetChunk.
    ''' </summary>
    Private Function ConvertNull(ByVal rs As dao.Recordset, ByVal sField As String, ByVal nFieldType As dao.DataTypeEnum) As Object

        Dim nLabel As Short

        Try

            nLabel = 1
            If rs Is Nothing Then
                ConvertNull = GetDefaultFieldValue(nFieldType)
                Exit Function
            End If

            nLabel = 2
            nFieldType = DataType(rs, sField)


            nLabel = 3
            If rs.BOF() OrElse rs.EOF Then
                ConvertNull = GetDefaultFieldValue(nFieldType)
                Exit Function
            End If

            nLabel = 4
            If Not rs.Fields(sField).Value Is DBNull.Value Then
                nLabel = 5
                If nFieldType = dao.DataTypeEnum.dbLongBinary Or nFieldType = dao.DataTypeEnum.dbMemo Then
                    ConvertNull = rs.Fields(sField).GetChunk(0, rs.Fields(sField).FieldSize)
                Else
                    ConvertNull = rs.Fields(sField).Value
                End If
                Exit Function
            Else
                nLabel = 6
                ConvertNull = GetDefaultFieldValue(nFieldType)
            End If

        Catch ex As Exception

            ' Logs which step failed with the field and symbol, then rethrows so callers can pick
            ' out the COM error they handle.
            modOTError.Log(CStr(rs Is Nothing) & " " & sField & " " & msSymbol & " " & nFieldType & " " & nLabel)

            Throw
        End Try

    End Function

    '- 11/2005
    Public Function AddSymbol(ByVal sSymbol As String) As Boolean

        ' Appends a row with the trimmed symbol and default country and exchange to whatever table
        ' mrsDatabase has open; any error, including no open table, yields False.
        Try
            mrsDatabase.AddNew()
            mrsDatabase.Fields("Symbol").Value = Trim(sSymbol)
            mrsDatabase.Fields("Country").Value = goTradePeriodMgr.DefaultCountry
            mrsDatabase.Fields("ExchangeName").Value = goTradePeriodMgr.DefaultExchange
            mrsDatabase.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)
            AddSymbol = True
        Catch ex As Exception
            AddSymbol = False
        End Try

    End Function

    ''' <summary>
    ''' Drops every recordset and flag; msSymbol is kept so AcquireFocusList can reload it.
    ''' </summary>
    Public Sub ReleaseFocusList() Implements LandeBex.ReleaseFocusList
        CloseRecordsets(True)
    End Sub

    ''' <summary>
    ''' Reloads msSymbol without setting SymType, so the type is searched again.
    ''' </summary>
    Public Sub AcquireFocusList() Implements LandeBex.AcquireFocusList

        SetSymbolInternal(msSymbol, "CSymbol.AcquireFocusList", True)

    End Sub


    ''' <summary>
    ''' Maps the requested kind to the DAO types accepted for it: a Long request accepts byte,
    ''' integer, long and big integer fields, and a single-or-double request also accepts currency.
    ''' An unknown kind raises the invalid-field-type error.
    ''' </summary>
    Private Function CheckFieldType(ByVal rs As dao.Recordset, ByVal sField As String, ByVal nType As enuFieldType) As Boolean

        Dim fld As dao.Field

        fld = rs.Fields(sField)
        Select Case nType
            Case enuFieldType.knFieldTypeString
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbText Or fld.Type = dao.DataTypeEnum.dbMemo)
            Case enuFieldType.knFieldTypeDate
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbDate)
            Case enuFieldType.knFieldTypeBoolean
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbBoolean)
            Case enuFieldType.knFieldTypeLong
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbByte Or fld.Type = dao.DataTypeEnum.dbBigInt Or fld.Type = dao.DataTypeEnum.dbLong Or fld.Type = dao.DataTypeEnum.dbInteger)
            Case enuFieldType.knFieldTypeDouble
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbDouble)
            Case enuFieldType.knFieldTypeSingleDouble
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbSingle Or fld.Type = dao.DataTypeEnum.dbDouble Or fld.Type = dao.DataTypeEnum.dbCurrency)
            Case enuFieldType.knFieldTypeBinary
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbBinary)
            Case Else
                Err.Raise(ERROR_INVALID_FIELD_TYPE, "CheckFieldType", "Invalid field type: " & nType)

        End Select

    End Function

    ''' <summary>
    ''' The first store whose field list names the field decides by its type check alone, in the
    ''' order focus list, database, joined, paths and, when bConfirm is set, confirm list; a type
    ''' mismatch there returns False without looking further.
    ''' </summary>
    Private Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType, ByVal bConfirm As Boolean) As Boolean

        Dim sFieldUC As String
        sFieldUC = "|" & sField.ToUpper(System.Globalization.CultureInfo.InvariantCulture) & "|"

        If mbInFocusList Then
            If InStr(msFocusListFields, sFieldUC) Then
                Return CheckFieldType(mrsFocusList, sField, nType)
            End If
        End If

        If mbInDatabase Then
            If InStr(msDatabaseFields, sFieldUC) Then
                Return CheckFieldType(mrsDatabase, sField, nType)
            End If
        End If

        If mbInJoined Then
            If InStr(msJoinedFields, sFieldUC) Then
                Return CheckFieldType(mrsJoined, sField, nType)
            End If
        End If

        If mbInPaths Then
            If InStr(msPathsFields, sFieldUC) Then
                Return CheckFieldType(mrsPaths, sField, nType)
            End If
        End If

        If bConfirm And mbInConfirmList Then
            If InStr(msConfirmListFields, sFieldUC) Then
                Return CheckFieldType(mrsConfirmList, sField, nType)
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Resets every cached value to its default, then reads name, commodity, exchange, country and
    ''' type-specific figures; values read through GetField come from the focus list before the
    ''' database.
    ''' </summary>
    Private Sub SetCommonFields()

        msName = ""
        msDisplaySymbol = String.Empty
        msCommodity = ""
        mdPriceFactor = 1
        mdLotSize = 1000
        mdMargin = 0
        mfTypicalPrice = 0
        mdPip = Nothing
        mdSpread = Nothing
        mdTickSize = 0
        mnCurrencyIndicator = enuGlobalCurrencyIndicator.knCurrencyIndicatorNotGlobal
        mdCurrencyRate = 1
        mdLeverage = 1
        mdFirstNoticeDate = New Date(1970, 1, 1)

        msCommodity = GetFieldString("Commodity")
        msName = GetFieldString("name")

        ' Futures read price factor, margin and typical through GetField, treating a zero price
        ' factor as 1; tick size and expiry come from the database only.
        If mnSymbolType = enuSymbolType.knSymTypeFuture Then
            mdPriceFactor = GetFieldDouble("PFactor")
            If mdPriceFactor = 0 Then mdPriceFactor = 1
            mdMargin = GetFieldDouble("Margin")
            mfTypicalPrice = GetFieldSingle("Typical")
            mdTickSize = GetDBFieldDouble("TickSize")
            mdFirstNoticeDate = GetDBFieldDate("Expires")
        ElseIf mnSymbolType = CallaRo.enuSymbolType.knSymTypeForex Then
            ' Forex passes the joined and database recordsets, with USD as the currency the rate
            ' is found against.
            SetCommonFieldsForex(mrsJoined, mrsDatabase, msCommodity, "USD")
        ElseIf mnSymbolType = CallaRo.enuSymbolType.knSymTypeOption Then
            ' Options get a fixed price factor of 100.
            mdPriceFactor = 100
        End If

        ' An empty ExchangeName falls back to the default exchange, and that exchange also serves
        ' as route for types that do not read their own.
        msExchange = GetFieldString("ExchangeName")
        If msExchange = "" Then msExchange = goTradePeriodMgr.DefaultExchange
        msMainExchange = GetFieldString("Exchange")
        ' Only stocks and futures read ExchangeAll from the database; other types use the exchange
        ' itself.
        If (mnSymbolType = enuSymbolType.knSymTypeStock OrElse _
            mnSymbolType = enuSymbolType.knSymTypeFuture) Then
            msExchangeAll = GetDBFieldString("ExchangeAll")
        Else
            msExchangeAll = msExchange
        End If

        ' Futures and commodities read their broker route from the database; others route to their
        ' exchange.
        If mnSymbolType = CallaRo.enuSymbolType.knSymTypeFuture Or _
            mnSymbolType = CallaRo.enuSymbolType.knSymTypeCommodity Then
            msBrokerRoute = GetDBFieldString("BrokerRoute")
        Else
            msBrokerRoute = msExchange
        End If

        msCountry = GetFieldString("Country")
        If msCountry = "" Then msCountry = goTradePeriodMgr.DefaultCountry

    End Sub

    ''' <summary>
    ''' Resolves the requested symbol against this one through the process callback and returns a
    ''' new, initialized CSymbol for the resolved target, or Nothing when resolving fails.
    ''' </summary>
    Public Function QuerySymbol(ByVal sSymbol As String, ByVal sCountry As String, _
                                ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                ByVal sClient As String) As CallaRo.LandeBex

        Dim symTarget As CSymbol
        Dim symSource As LandeBex
        Dim tDPTarget As CallaRo.tSymbol
        Dim tDPSource As CallaRo.tSymbol

        tDPSource.sSymbol = msSymbol
        tDPSource.sCountry = msCountry
        tDPSource.sExchange = msExchange
        tDPSource.nSymbolType = mnSymbolType

        If Not goOTProcessCallback.ResolveSymbolEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSource, tDPTarget) Then Return Nothing

        symTarget = New CSymbol
        symSource = symTarget
        symSource.Initialize(tDPTarget.sSymbol, tDPTarget.sCountry, tDPTarget.sExchange, tDPTarget.nSymbolType, sClient)
        Return symSource
    End Function

    ''' <summary>
    ''' Reads a date only from the confirm list, giving the date default when it is not open or has
    ''' no row.
    ''' </summary>
    Private Function GetConfirmFieldDate(ByVal sField As String) As Date

        Dim sFieldUC As String
        sFieldUC = "|" & UCase$(sField) & "|"

        GetConfirmFieldDate = DirectCast(ConvertNull(mrsConfirmList, sField, dao.DataTypeEnum.dbDate), Date)

    End Function


    ''' <summary>
    ''' Writes straight to the confirm list without checking the field or the flag, so the confirm
    ''' list must be open on the symbol's row and hold the field.
    ''' </summary>
    Private Sub SetConfirmField(ByVal sField As String, ByVal vValue As Object)

        Dim sFieldUC As String
        sFieldUC = "|" & UCase$(sField) & "|"
        If mbEditing = False Then mrsConfirmList.Edit()
        If mrsConfirmList.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary Or _
            mrsConfirmList.Fields(sField).Type = dao.DataTypeEnum.dbMemo Then
            If vValue Is Nothing OrElse vValue Is DBNull.Value Then
                mrsConfirmList.Fields(sField).Value = vValue
            Else
                mrsConfirmList.Fields(sField).AppendChunk(vValue)
            End If
        Else
            mrsConfirmList.Fields(sField).Value = vValue
        End If
        If mbEditing = False Then mrsConfirmList.Update(dao.UpdateCriteriaEnum.dbUpdateRegular)

    End Sub
    ''' <summary>
    ''' Reads forex figures from the database and fills gaps: tick size falls back to pip, leverage
    ''' at or below zero becomes 100, and a zero lot size becomes 1000. The currency rate relates
    ''' the pair to sGlobalCurrency, using the first and second three letters of the commodity code.
    ''' </summary>
    Private Sub SetCommonFieldsForex(ByVal rsCommodities As dao.Recordset, ByVal rsFutures As dao.Recordset, ByVal sCommodity As String, ByVal sGlobalCurrency As String)

        mdMargin = GetDBFieldDouble("Margin")
        mfTypicalPrice = GetDBFieldSingle("Typical")
        mdPip = GetDBFieldDouble("Pip")
        mdLotSize = GetDBFieldDouble("LotSize")
        mdSpread = GetDBFieldDouble("Spread")
        mdLeverage = GetDBFieldDouble("Leverage")
        mdTickSize = GetDBFieldDouble("TickSize")

        If mdTickSize = 0 Then
            mdTickSize = mdPip
        End If

        If mdLeverage <= 0 Then
            mdLeverage = 100
        End If
        If mdLotSize = 0 Then mdLotSize = 1000

        mdPriceFactor = 1
        mdCurrencyRate = 1
        mnCurrencyIndicator = enuGlobalCurrencyIndicator.knCurrencyIndicatorNotGlobal
        Dim sTemp As String = sCommodity
        ' Codes shorter than six characters keep rate 1. When the second leg is the global
        ' currency, such as EURUSD against USD, the rate stays 1 as well.
        If Len(sTemp) < 6 Then Exit Sub
        If StrComp(Mid$(sTemp, 4, 3), sGlobalCurrency, CompareMethod.Text) = 0 Then
            Exit Sub
        End If
        Dim sQuery As String
        Dim bOpenedNewRecordset As Boolean
        ' Global currency first, such as USDJPY: the Close of the given recordset, or of a row
        ' queried by commodity when none was given, rounded to six places, becomes the rate, with
        ' the typical price as fallback.
        If StrComp(Mid$(sTemp, 1, 3), sGlobalCurrency, CompareMethod.Text) = 0 Then
            mnCurrencyIndicator = enuGlobalCurrencyIndicator.knCurrencyIndicatorGlobalCurrencyIs1stLeg
            If rsFutures Is Nothing Then
                sQuery = "SELECT [Close] FROM Futures WHERE [Commodity] = " & "'" & SQLFixup(sCommodity) & "'"
                rsFutures = goGlobals.gdbSymbols.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
                bOpenedNewRecordset = True
            End If

            If Not rsFutures.EOF Then
                mdCurrencyRate = Math.Round(CSng(modDBUtils.ScreenForNull(rsFutures.Fields("Close").Value, 0)), 6)
            End If
            If bOpenedNewRecordset Then
                rsFutures.Close()
            End If
            If mdCurrencyRate = 0 Then mdCurrencyRate = Math.Round(mfTypicalPrice, 6)
        Else
            ' Neither leg is the global currency, such as GBPJPY: the rate is left at 0 for
            ' SetExchangeRate to find through a cross pair.
            mnCurrencyIndicator = enuGlobalCurrencyIndicator.knCurrencyIndicatorGlobalCurrencyNot1stLeg
            mdCurrencyRate = 0
        End If

        If mdCurrencyRate = 0 Then
            If mdCurrencyRate = 0 Then SetExchangeRate(goGlobals.gdbSymbols, msCommodity, sGlobalCurrency)
        End If

        ' A rate still at 0 is only logged; the symbol keeps a zero rate.
        If mdCurrencyRate = 0 Then
            modOTError.Log(msSymbol & ": Crossrate vs USD not found. No signals will be generated.")
        End If
    End Sub
    ''' <summary>
    ''' Maps a type to its table; futures and forex share Futures, and both spread types share
    ''' AllSpreads. Any other type raises an error.
    ''' </summary>
    Public Shared Function GetSymTable(ByVal sSymbol As String, ByVal nSymType As enuSymbolType) As String

        Select Case nSymType
            Case enuSymbolType.knSymTypeStock : Return "Stocks"
            Case enuSymbolType.knSymTypeIndt : Return "Industries"
            Case enuSymbolType.knSymTypeCompositeIndicator : Return "CustomGroups"
            Case enuSymbolType.knSymTypeIndex : Return "Indexes"
            Case enuSymbolType.knSymtypeSpreadStock : Return "AllSpreads"
            Case enuSymbolType.knSymTypeCommodity : Return "Commodities"
            Case enuSymbolType.knSymTypeFuture : Return "Futures"
            Case enuSymbolType.knSymTypeForex : Return "Futures"
            Case enuSymbolType.knSymTypeFutureSpread : Return "AllSpreads"
            Case enuSymbolType.knSymTypeFund : Return "Funds"
            Case enuSymbolType.knSymTypeOption : Return "Options"
            Case Else
                Err.Raise(vbObjectError, "GetSymTable", "Invalid symbol type.")
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns names through TL for the listed types; any other value gives an untranslated Unknown
    ''' text with the number in parentheses.
    ''' </summary>
    Public Shared Function ConvertSymbolTypeToString(ByVal nSymbolType As enuSymbolType) As String

        Select Case nSymbolType
            Case enuSymbolType.knSymTypeCommodity : Return TL("Commodity")
            Case enuSymbolType.knSymTypeFund : Return TL("Fund")
            Case enuSymbolType.knSymTypeFuture : Return TL("Future")
            Case enuSymbolType.knSymTypeFutureSpread : Return TL("FutureSpread")
            Case enuSymbolType.knSymTypeIndt : Return TL("Group")
            Case enuSymbolType.knSymTypeIndex : Return TL("Index")
            Case enuSymbolType.knSymTypeInvalid : Return TL("Invalid Symbol Type")
            Case enuSymbolType.knSymTypeStock : Return TL("Stock")
            Case enuSymbolType.knSymtypeSpreadStock : Return TL("StockSpread")
            Case enuSymbolType.knSymTypeOption : Return TL("Option")
            Case enuSymbolType.knSymTypeCompositeIndicator : Return TL("Composite")
            Case Else
                Return ("Unknown (" & nSymbolType & ")")
        End Select

    End Function

    ''' <summary>
    ''' Finds the field's type by a case-insensitive scan of the recordset's fields and throws when
    ''' the name is absent.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function DataType(ByVal rs As dao.Recordset, ByVal sField As String) As dao.DataTypeEnum

        Dim fld As dao.Field

        For Each fld In rs.Fields
            If StrComp(fld.Name, sField, CompareMethod.Text) = 0 Then Return fld.Type
        Next fld

        Throw New Exception("DataType:Field " & sField & " Not found in collection")

    End Function


    Public Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) Implements CallaRo.LandeBex.Initialize

        Dim bReInitialize As Boolean = False

        If bReInitialize Then
            If mbInDatabase AndAlso mbInFocusList AndAlso mbInConfirmList Then
                'Already initialized
                Exit Sub
            End If
        End If

        If (bReInitialize = False OrElse (mbInDatabase = False OrElse mbInFocusList = False)) Then
            ' SymType is set right before the load so the given type is kept rather than searched.
            SymType = nSymbolType
            SetSymbolInternal(sSymbol, sClient, True)
        End If

        ' The confirm list is sought by symbol, country, exchange and type together, so the same
        ' symbol under another exchange counts as absent.
        If mbFocusListOpen AndAlso mrsConfirmList IsNot Nothing Then
            If bReInitialize = False OrElse mbInConfirmList = False Then
                mrsConfirmList.Seek("=", sSymbol, sCountry, sExchange, nSymbolType)
                mbInConfirmList = Not mrsConfirmList.NoMatch
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns QuerySymbol's result; Nothing passes through when resolving fails.
    ''' </summary>
    Private Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sClient As String) As CallaRo.LandeBex Implements CallaRo.LandeBex.GetSymbol

        Dim symbol As CallaRo.LandeBex = QuerySymbol(sSymbol, sCountry, sExchange, nSymbolType, sClient)

        If symbol Is Nothing Then
            Return Nothing
        End If
        Return symbol

    End Function

    Private Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByRef tDPSymbol As CallaRo.tSymbol, ByVal bAdd As Boolean, ByVal sClient As String) As CallaRo.LandeBex Implements CallaRo.LandeBex.GetConfirmSymbol
        'For Resolve Symbol:
        'The database (the joined query to be precise) may be updated due to resolving an existing symbol i.e. Delisted, merger etc...
        'A query is run and returns a record set. This is the reason why ResolveSymbol requires the commodity to be ready to recieve an OTDAO RecordSet.


        Dim symTarget As CSymbol
        Dim symSource As LandeBex

        Dim tDPTarget As CallaRo.tSymbol

        ' A failed resolve returns Nothing only when the target type came back as -1; otherwise
        ' the returned target is still used.
        If Not goOTProcessCallback.ResolveSymbolEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, tDPTarget) Then
            'Unable to resolve this symbol.
            If tDPTarget.nSymbolType = -1 Then Return Nothing
        End If


        ' An empty resolved symbol is logged and yields Nothing.
        If Trim$(tDPTarget.sSymbol) = "" Then
            modOTError.Log("Resolve symbol returned empty string for {0};{1};{2};{3}", sSymbol, sCountry, sExchange, nSymbolType)
            Return Nothing
        End If

        symTarget = New CSymbol
        symSource = symTarget

        symSource.Initialize(tDPTarget.sSymbol, tDPTarget.sCountry, tDPTarget.sExchange, tDPTarget.nSymbolType, sClient)

        ' Closes this instance's recordsets, not the target's.
        CloseRecordsets(True)
        ' A target found in the confirm or focus list is returned at once; otherwise it is
        ' disposed unless bAdd asks to keep it, in which case it is initialized again and
        ' returned.
        If symTarget.InConfirmList Or symTarget.InFocusList Then Return symSource

        If bAdd = False Then symTarget.Dispose() : Return Nothing
        symSource.Initialize(tDPTarget.sSymbol, tDPTarget.sCountry, tDPTarget.sExchange, tDPTarget.nSymbolType, sClient)
        CloseRecordsets(True)
        Return symSource

    End Function

    ''' <summary>
    ''' Besides closing recordsets, clears mbEditing so a later EndUpdate does nothing.
    ''' </summary>
    Private Sub LandeBex_Dispose() Implements CallaRo.LandeBex.Dispose
        'Ensure all cleanup is done properly.
        CloseRecordsets(True)
        mbEditing = False
    End Sub

    Private Sub LandeBex_BeginUpdate() Implements CallaRo.LandeBex.BeginUpdate
        Call Me.BeginUpdate()
    End Sub

    Private Sub LandeBex_EndUpdate() Implements CallaRo.LandeBex.EndUpdate
        Call Me.EndUpdate()
    End Sub

    Private ReadOnly Property LandeBex_Symbol() As String Implements CallaRo.LandeBex.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property DisplaySymbol() As String Implements CallaRo.LandeBex.DisplaySymbol
        Get
            Return msDisplaySymbol
        End Get
    End Property

    ''' <summary>
    ''' The name and the other interface properties below return values cached at load time by
    ''' SetCommonFields, not live recordset values.
    ''' </summary>
    Private ReadOnly Property LandeBex_Name() As String Implements CallaRo.LandeBex.Name
        Get
            Return msName
        End Get
    End Property

    Private ReadOnly Property LandeBex_Country() As String Implements CallaRo.LandeBex.Country
        Get
            Return msCountry
        End Get
    End Property

    Private ReadOnly Property LandeBex_Exchange() As String Implements CallaRo.LandeBex.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Private ReadOnly Property MainExchange() As String Implements CallaRo.LandeBex.MainExchange
        Get
            Return msMainExchange
        End Get
    End Property

    Private ReadOnly Property ExchangeAll() As String Implements CallaRo.LandeBex.ExchangeAll
        Get
            Return msExchangeAll
        End Get
    End Property

    Private ReadOnly Property BrokerRoute() As String Implements CallaRo.LandeBex.BrokerRoute
        Get
            Return msBrokerRoute
        End Get
    End Property

    ''' <summary>
    ''' Asks the focus-list form through the process callback with an empty third argument; this
    ''' instance's state is not used.
    ''' </summary>
    Private Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean Implements CallaRo.LandeBex.SymbolExistsInFL
        Return goOTProcessCallback.frmFocusListSymbolExists(sSymbol, bAdd, "")
    End Function


    Private ReadOnly Property SymbolType() As CallaRo.enuSymbolType Implements CallaRo.LandeBex.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Private ReadOnly Property TickSize() As Double Implements CallaRo.LandeBex.TickSize
        Get
            Return mdTickSize
        End Get
    End Property

    Private ReadOnly Property Commodity() As String Implements CallaRo.LandeBex.Commodity
        Get
            Return msCommodity
        End Get
    End Property

    Private ReadOnly Property Margin() As Double Implements CallaRo.LandeBex.Margin
        Get
            Return mdMargin
        End Get
    End Property

    Private ReadOnly Property PriceFactor() As Double Implements CallaRo.LandeBex.PriceFactor
        Get
            Return mdPriceFactor
        End Get
    End Property

    Private ReadOnly Property LotSize() As Double Implements CallaRo.LandeBex.LotSize
        Get
            Return mdLotSize
        End Get
    End Property

    Private ReadOnly Property TypicalPrice() As Single Implements CallaRo.LandeBex.TypicalPrice
        Get
            Return mfTypicalPrice
        End Get
    End Property

    Private ReadOnly Property FirstNoticeDate() As Date Implements CallaRo.LandeBex.FirstNoticeDate
        Get
            Return mdFirstNoticeDate
        End Get
    End Property

    Private ReadOnly Property Pip() As Double Implements CallaRo.LandeBex.Pip
        Get
            Return mdPip
        End Get
    End Property

    Private ReadOnly Property Spread() As Double Implements CallaRo.LandeBex.Spread
        Get
            Return mdSpread
        End Get
    End Property

    Private ReadOnly Property CurrencyRate() As Double Implements CallaRo.LandeBex.CurrencyRate
        Get
            Return mdCurrencyRate
        End Get
    End Property


    Private ReadOnly Property Leverage() As Double Implements CallaRo.LandeBex.Leverage
        Get
            Return mdLeverage
        End Get
    End Property

    Private ReadOnly Property GlobalCurrencyIndicator() As CallaRo.enuGlobalCurrencyIndicator Implements CallaRo.LandeBex.GlobalCurrencyIndicator
        Get
            Return mnCurrencyIndicator
        End Get
    End Property

    ''' <summary>
    ''' The interface version never consults the confirm list.
    ''' </summary>
    Private Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean Implements CallaRo.LandeBex.FieldExists
        Return FieldExists(sField, nType, False)
    End Function

    ''' <summary>
    ''' Raises field-not-found when no loaded store has a text or memo field of that name, otherwise
    ''' reads with focus-list priority.
    ''' </summary>
    Private Function GetString(ByVal sField As String) As String Implements CallaRo.LandeBex.GetString

        If Not FieldExists(sField, enuFieldType.knFieldTypeString, False) Then Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldString", "Field " & sField & " not found in the database.")
        Return GetFieldString(sField)

    End Function

    ''' <summary>
    ''' A missing or mistyped field is silently skipped unless the symbol is in both the database
    ''' and the focus list; then it is logged and SetField still runs, writing only where the field
    ''' exists. SetLong, SetDouble, SetDate and SetBoolean follow the same rule.
    ''' </summary>
    Private Sub SetString(ByVal sField As String, ByVal sValue As String) Implements CallaRo.LandeBex.SetString

        If Not FieldExists(sField, enuFieldType.knFieldTypeString, False) Then
            If mbInDatabase And mbInFocusList Then
                modOTError.Log(msSymbol & " - SetFieldString: Field " & sField & " not found in the database/focus list.")
            Else
                Exit Sub
            End If
        End If
        SetField(sField, sValue)

    End Sub

    ''' <summary>
    ''' A missing field is only logged; the read still runs and returns 0 when no store has it.
    ''' </summary>
    Private Function GetLong(ByVal sField As String) As Integer Implements CallaRo.LandeBex.GetLong


        If Not FieldExists(sField, enuFieldType.knFieldTypeLong, False) Then
            modOTError.Log("LandeBex_GetInteger: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & CStr(mnSymbolType) & ", " & CStr(mbInFocusList) & ", " & CStr(mbInDatabase) & ", " & CStr(mbInJoined) & ", " & CStr(mbInPaths) & ").")
        End If

        Return CInt(GetFieldInteger(sField))

    End Function

    Private Sub SetLong(ByVal sField As String, ByVal lValue As Integer) Implements CallaRo.LandeBex.SetLong
        If Not FieldExists(sField, enuFieldType.knFieldTypeLong, False) Then
            If mbInDatabase And mbInFocusList Then
                modOTError.Log(msSymbol & " - SetFieldInteger: Field " & sField & " not found in the database/focus list.")
            Else
                Exit Sub
            End If
        End If
        SetField(sField, lValue)
    End Sub

    ''' <summary>
    ''' Unlike GetLong, a missing field is logged and then raises field-not-found.
    ''' </summary>
    Private Function GetDouble(ByVal sField As String) As Double Implements CallaRo.LandeBex.GetDouble


        If Not FieldExists(sField, enuFieldType.knFieldTypeSingleDouble, False) Then
            modOTError.Log("LandeBex_GetDouble: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & CStr(mnSymbolType) & ", " & CStr(mbInFocusList) & ", " & CStr(mbInDatabase) & ", " & CStr(mbInJoined) & ", " & CStr(mbInPaths) & ").")
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldDouble", "Field " & sField & " not found in the database.")
        End If

        Return GetFieldDouble(sField)

    End Function


    Private Sub SetDouble(ByVal sField As String, ByVal dValue As Double) Implements CallaRo.LandeBex.SetDouble


        If Not FieldExists(sField, enuFieldType.knFieldTypeSingleDouble, False) Then
            If mbInDatabase And mbInFocusList Then
                modOTError.Log(msSymbol & " - SetFieldDouble: Field " & sField & " not found in the database/focus list.")
            Else
                Exit Sub
            End If
        End If
        SetField(sField, dValue)

        ' Cached values are refreshed only for these exact names, compared in upper case; other
        ' fields leave the cache as loaded.
        Select Case sField.ToUpper
            Case "MARGIN" : mdMargin = dValue
            Case "PRICEFACTOR" : mdPriceFactor = dValue
            Case "LOTSIZE" : mdLotSize = dValue
            Case "TYPICALPRICE", "TYPICAL" : mfTypicalPrice = CSng(dValue)
        End Select

    End Sub


    ''' <summary>
    ''' With bConfirm the confirm list counts as a source; the value comes from the confirm list
    ''' only when the symbol is not in the focus list.
    ''' </summary>
    Private Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date Implements CallaRo.LandeBex.GetDate


        If Not FieldExists(sField, enuFieldType.knFieldTypeDate, bConfirm) Then
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldDate", "Field " & sField & " not found in the database.")
        End If

        If mbInFocusList Or Not bConfirm Then
            Return GetFieldDate(sField)
        Else
            Return GetConfirmFieldDate(sField)
        End If

    End Function


    ''' <summary>
    ''' Writes through SetField when the symbol is in the focus list, else to the confirm list when
    ''' bConfirm is set and it is loaded; a symbol held only in the database gets no write.
    ''' </summary>
    Private Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date) Implements CallaRo.LandeBex.SetDate


        If Not FieldExists(sField, enuFieldType.knFieldTypeDate, bConfirm) Then
            If mbInDatabase And mbInFocusList Then
                modOTError.Log(msSymbol & " - SetFieldDate: Field " & sField & " not found in the database/focus list.")
            Else
                Exit Sub
            End If
        End If

        If mbInFocusList Then
            SetField(sField, dValue)
        ElseIf bConfirm And mbInConfirmList Then
            SetConfirmField(sField, dValue)
        End If

    End Sub

    ''' <summary>
    ''' Raises field-not-found when no loaded store has a Boolean field of that name.
    ''' </summary>
    Private Function GetBoolean(ByVal sField As String) As Boolean Implements CallaRo.LandeBex.GetBoolean


        If Not FieldExists(sField, enuFieldType.knFieldTypeBoolean, False) Then
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldBoolean", "Field " & sField & " not found in the database.")
        End If

        Return GetFieldBoolean(sField)

    End Function


    Private Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean) Implements CallaRo.LandeBex.SetBoolean


        If Not FieldExists(sField, enuFieldType.knFieldTypeBoolean, False) Then
            If mbInDatabase And mbInFocusList Then
                modOTError.Log(msSymbol & " - SetFieldBoolean: Field " & sField & " not found in the database/focus list.")
            Else
                Exit Sub
            End If
        End If

        SetField(sField, bValue)

    End Sub

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Friend ReadOnly Property Client() As String
        Get
            Return msClient
        End Get
    End Property

    ''' <summary>
    ''' Skips the reload when the symbol matches the current one, ignoring case; a type set through
    ''' SymType beforehand then stays pending for the next load.
    ''' </summary>
    Public Sub SetSymbol(ByVal sSymbol As String, ByVal sClient As String)

        If StrComp(sSymbol, msSymbol, CompareMethod.Text) = 0 Then Exit Sub
        SetSymbolInternal(sSymbol, sClient, True)
    End Sub

    ''' <summary>
    ''' An empty cached country or exchange falls back to the goTradePeriodMgr defaults.
    ''' </summary>
    Public ReadOnly Property Country() As String
        Get
            If msCountry = "" Then Return goTradePeriodMgr.DefaultCountry
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            If msExchange = "" Then Return goTradePeriodMgr.DefaultExchange
            Return msExchange
        End Get
    End Property

    ''' <summary>
    ''' Setting the type also arms the one-shot flag, so it must happen right before SetSymbol or
    ''' another load for the type to be kept.
    ''' </summary>
    Public Property SymType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal nType As enuSymbolType)
            mnSymbolType = nType
            mbTypeSet = True
        End Set
    End Property

    Public ReadOnly Property EarningsDate() As Date Implements LandeBex.EarningsDate
        Get
            Return mdEarningsDate
        End Get
    End Property

    Public ReadOnly Property ConsensusEstimate() As Single Implements LandeBex.ConsensusEstimate
        Get
            Return mfConsensusEstimate
        End Get
    End Property

    Public ReadOnly Property InFocusList() As Boolean Implements LandeBex.InFocusList
        Get
            Return mbInFocusList
        End Get
    End Property

    Public ReadOnly Property InConfirmList() As Boolean
        Get
            Return mbInConfirmList
        End Get
    End Property

    Public ReadOnly Property InDatabase() As Boolean
        Get
            Return mbInDatabase
        End Get
    End Property

    Public ReadOnly Property InJoined() As Boolean
        Get
            Return mbInJoined
        End Get
    End Property

    Public ReadOnly Property InPaths() As Boolean
        Get
            Return mbInPaths
        End Get
    End Property


    Public ReadOnly Property SymTable() As String
        Get
            Return msTable
        End Get
    End Property


    '- 3/2006
    <CLSCompliant(False)> _
    Public ReadOnly Property rsDatabase() As dao.Recordset
        Get
            ' The open table recordset itself, on the symbol's row when InDatabase is True, and
            ' Nothing after CloseRecordsets.
            Return mrsDatabase
        End Get
    End Property

    ''' <summary>
    ''' Reads from the focus list when it holds the field, otherwise from the database sources
    ''' through GetDBField. The handled COM error on the focus list is logged and the database is
    ''' tried instead; other errors propagate.
    ''' </summary>
    Public Function GetField(ByVal sField As String, ByVal nFieldType As dao.DataTypeEnum) As Object

        Dim sFieldUC As String

        sFieldUC = "|" & UCase$(sField) & "|"

        If mbInFocusList AndAlso InStr(msFocusListFields, sFieldUC) Then
            Try
                Return ConvertNull(mrsFocusList, sField, nFieldType)
            Catch comx As COMException
                If comx.ErrorCode = -2146825121 Then
                    Call modOTError.Log("{0} - CSymbol.GetField({1}) (Focus List): Record deleted error - {2} (handled).", msSymbol, sField, comx.ErrorCode)
                Else
                    Throw
                End If
            End Try
        End If

        'Go to the database
        Return GetDBField(sField, nFieldType)

    End Function

    ''' <summary>
    ''' Returns the value from the first of database, joined and paths that holds the field, or the
    ''' type default. PATH is looked up only among the paths.
    ''' </summary>
    Public Function GetDBField(ByVal sField As String, ByVal nFieldType As dao.DataTypeEnum) As Object

        Dim vValue As Object
        Dim sFieldUC As String

        sFieldUC = "|" & UCase$(sField) & "|"
        vValue = GetDefaultFieldValue(nFieldType) 'intialize to a default value in case a record isn't returned

        '3/3/2017
        If sFieldUC <> "|PATH|" Then

            If InDatabase Then
                If InStr(msDatabaseFields, sFieldUC) Then
                    Try
                        vValue = ConvertNull(mrsDatabase, sField, nFieldType)

                        If StrComp(sField, "Commodity", CompareMethod.Text) = 0 Then
                            'value of Commodity and Commodities table should be Chars, but in fact they are VarChar().
                            'This additional check to get rid of the excess spaces
                            vValue = Trim(vValue)

                        End If
                        ' GoTo skips the remaining sources, so the database value wins over joined
                        ' and path values of the same name.
                        GoTo AfterTry
                    Catch comx As COMException
                        ' On the handled COM error the default stays and the next source is tried.
                        If comx.ErrorCode = -2146825121 Then
                            Call modOTError.Log("{0} - CSymbol.GetDBField({1}) (Symbols32): Record deleted error - {2} (handled).", msSymbol, sField, comx.ErrorCode)
                        Else
                            Throw
                        End If
                    End Try

                End If
            End If

            If InJoined Then
                If InStr(msJoinedFields, sFieldUC) Then
                    Try
                        vValue = ConvertNull(mrsJoined, sField, nFieldType)
                        GoTo AfterTry
                    Catch comx As COMException
                        If comx.ErrorCode = -2146825121 Then
                            Call modOTError.Log("{0} - CSymbol.GetDBField({1}) (Joined): Record deleted error - {2} (handled).", msSymbol, sField, comx.ErrorCode)
                        Else
                            Throw
                        End If
                    End Try


                End If
            End If

        End If

        If InPaths Then
            If InStr(msPathsFields, sFieldUC) Then
                Try
                    vValue = ConvertNull(mrsPaths, sField, nFieldType)
                    If UCase$(sField) = "PATH" Then
                        ' Example: a path Daily with index -2 becomes the symbol directory
                        ' followed by Daily; an index of 0 or more keeps the path unchanged.
                        If CStr(vValue) <> "" And CInt(ConvertNull(mrsPaths, "index", nFieldType)) < 0 Then
                            vValue = goGlobals.SymbolDir & CStr(vValue)
                        End If
                    End If
                    GoTo AfterTry
                Catch comx As COMException
                    If comx.ErrorCode = -2146825121 Then
                        Call modOTError.Log("{0} - CSymbol.GetDBField({1}) (Paths): Record deleted error - {2} (handled).", msSymbol, sField, comx.ErrorCode)
                    Else
                        Throw
                    End If
                End Try
            End If
        End If
AfterTry:
        Return vValue


    End Function


    ''' <summary>
    ''' Defaults returned when a field or row is missing: empty text, the date literal below, zero
    ''' numbers, False, and Nothing for long binary; other types, such as autonumber, give 0.
    ''' </summary>
    Private Function GetDefaultFieldValue(ByVal nFieldType As dao.DataTypeEnum) As Object

        Select Case nFieldType
            Case dao.DataTypeEnum.dbText, dao.DataTypeEnum.dbMemo, dao.DataTypeEnum.dbChar
                Return ""
            Case dao.DataTypeEnum.dbDate
                Return #12/31/1899#
            Case dao.DataTypeEnum.dbSingle
                Return 0.0F
            Case dao.DataTypeEnum.dbDouble, dao.DataTypeEnum.dbCurrency
                Return 0.0R
            Case dao.DataTypeEnum.dbLongBinary
                Return Nothing
            Case dao.DataTypeEnum.dbBoolean
                Return False
            Case dao.DataTypeEnum.dbInteger, dao.DataTypeEnum.dbLong, dao.DataTypeEnum.dbByte
                Return 0
            Case Else '- This is valid for autonumber fields
                Return 0
        End Select

    End Function


    ''' <summary>
    ''' Finds a cross rate for a pair whose legs both differ from sGlobalCurrency, such as GBPJPY
    ''' against USD: first USDJPY Close from Futures, then JPYUSD Close inverted, then the same two
    ''' pairs' Typical from Commodities. Each step runs only while the rate is still 0, and results
    ''' are rounded to six places.
    ''' </summary>
    Private Sub SetExchangeRate(ByVal dbSymbols As dao.Database, ByVal sCommodity As String, ByVal sGlobalCurrency As String)

        Dim sTemp As String
        Dim rs As dao.Recordset

        If Len(sCommodity) < 6 Then Exit Sub
        sTemp = sGlobalCurrency & sCommodity.Substring(3, 3)

        rs = dbSymbols.OpenRecordset("SELECT [Close] FROM [Futures] WHERE [Commodity]='" & modDBUtils.SQLFixup(sTemp) & "'", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)

        If Not rs.EOF Then
            mdCurrencyRate = Math.Round(CSng(modDBUtils.ScreenForNull(rs.Fields("Close").Value, 0)), 6)
        End If
        ' The first recordset is closed before it is reopened on the reversed pair.
        If mdCurrencyRate = 0 Then
            rs.Close()
            ' For the reversed pair the rate is inverted: a close of 0.008 gives 1 / 0.008 = 125.
            sTemp = sCommodity.Substring(3, 3) & sGlobalCurrency
            rs = dbSymbols.OpenRecordset("SELECT [Close] FROM [Futures] WHERE [Commodity]='" & modDBUtils.SQLFixup(sTemp) & "'", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
            If Not rs.EOF Then
                mdCurrencyRate = Math.Round(CSng(modDBUtils.ScreenForNull(rs.Fields("Close").Value, 0)), 6)
                If mdCurrencyRate <> 0 Then mdCurrencyRate = Math.Round(CDbl(1 / mdCurrencyRate), 6)
            Else
                mdCurrencyRate = 0
            End If
        End If
        rs.Close()

        ' Commodities typical prices are the last resort, tried in the same direct-then-inverted
        ' order.
        If mdCurrencyRate = 0 Then
            sTemp = sGlobalCurrency & sCommodity.Substring(3, 3)
            rs = dbSymbols.OpenRecordset("SELECT [Typical] FROM [Commodities] WHERE [Commodity]='" & modDBUtils.SQLFixup(sTemp) & "'", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
            If Not rs.EOF Then
                mdCurrencyRate = Math.Round(CSng(modDBUtils.ScreenForNull(rs.Fields("Typical").Value, 0)), 6)
            End If

            If mdCurrencyRate = 0 Then
                rs.Close()
                sTemp = sCommodity.Substring(3, 3) & sGlobalCurrency
                rs = dbSymbols.OpenRecordset("SELECT [Typical] FROM [Commodities] WHERE [Commodity]='" & modDBUtils.SQLFixup(sTemp) & "'", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
                If Not rs.EOF Then
                    mdCurrencyRate = Math.Round(CSng(modDBUtils.ScreenForNull(rs.Fields("Typical").Value, 0)), 6)
                    If mdCurrencyRate <> 0 Then mdCurrencyRate = Math.Round(CDbl(1 / mdCurrencyRate), 6)
                End If
            End If
            rs.Close()

        End If

    End Sub

End Class
