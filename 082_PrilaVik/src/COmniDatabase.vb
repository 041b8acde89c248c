' Reads and writes the binary quote, correction, split and history files, and writes
' pipe-separated text and binary records for corporate actions and fundamentals. Each Load method
' reads a header with a BinaryReader and rejects versions newer than the writer produces. It then
' fills a SortedList keyed by symbol, passing any exception to the MustOverride
' HandleDecodingException. Each Save method writes a header with the record count and flags, then
' one record per list entry in key order. The Update methods merge a source list into a
' destination list. The text writers build "|"-separated lines under a "Version=2005.1" header of
' type-tagged column names.
Option Explicit On

Imports PelviLix.modDBUtils
Imports CallaRo.modLocalize

''' <summary>
''' Has no instance fields. Every method works only on the streams, writers and lists passed in, so
''' one instance can serve any number of files.
''' </summary>
Public MustInherit Class COmniDatabase

#Region "Constants"
	''' <summary>
	''' Separates fields in every text line and header written here. Writers append it after each
	''' field and then drop the last character, so it must stay one character long.
	''' </summary>
	Public Const FIELD_SEP As String = "|"
#End Region


#Region "Public implementation of Class Quotes"
	''' <summary>
	''' Country and type come from the caller and overwrite whatever the record held; exchange and
	''' name are blanked. Any exception goes to HandleDecodingException, including a bad version, a
	''' short stream or a duplicate symbol. True is returned whenever that handler returns instead
	''' of throwing.
	''' </summary>
	Public Function LoadQuotes(ByVal oStream As IO.Stream, ByVal sQuotesFile As String, ByVal sCountry As String, ByVal nType As CallaRo.enuSymbolType, ByRef bTime As Boolean, ByRef listQuotes As SortedList) As Boolean

		Dim oReader As IO.BinaryReader
		Dim tHdr As TypeQuotesHeader
		Dim oTmp As CSymbolQuote

		oReader = New IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

		Try
			tHdr.FromBinary(oReader)
			If tHdr.nVersion>2 Then
				Throw New ApplicationException(sQuotesFile + ": Invalid file version (" + tHdr.nVersion.ToString() + "). Possible corrupted file.")
			End If

			bTime = tHdr.bTimeStamps
			' ListCapacity caps the preallocation by the stream length, so a damaged count cannot
			' reserve a huge list.
			listQuotes = New SortedList(ListCapacity(tHdr.nNumQuotes, oStream))
			For i As Integer = 0 To tHdr.nNumQuotes-1
				oTmp = New CSymbolQuote()
				oTmp.FromBinary(oReader, tHdr.nPriceType, tHdr.bTimeStamps)
				oTmp.tSymbol.sCountry = sCountry
				oTmp.tSymbol.nType = nType
				oTmp.tSymbol.sExchange = ""
				oTmp.tSymbol.sName = ""

				' SortedList.Add throws on a key already present, so a file listing a symbol twice
				' ends in the handler.
				listQuotes.Add(oTmp.tSymbol.sSymbol, oTmp)
			Next
		Catch e As Exception
			HandleDecodingException("LoadQuotes", e, sCountry, nType, sQuotesFile, enuFileType.enuQuote)
		Finally
			' Closing the BinaryReader also closes oStream, so the stream cannot be reused after
			' this call.
			oReader.Close()
			oReader = Nothing
		End Try

		Return True

	End Function

	''' <summary>
	''' Writes a version-2 header and then each quote in ascending symbol order. The same price type
	''' and timestamp flag go into the header and into every record, which is what LoadQuotes relies
	''' on when it reads them back. The writer is left open, so the stream stays usable for the
	''' caller.
	''' </summary>
	Public Sub SaveQuotes(ByVal oStream As IO.Stream, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean, ByVal listQuotes As SortedList)

		Dim oHdr As TypeQuotesHeader
		Dim oWriter As IO.BinaryWriter
		Dim oTmp As CSymbolQuote

		' Writing always starts at position 0, over whatever the stream held.
		oStream.Seek(0, IO.SeekOrigin.Begin)

		' Create the header
		oWriter = New IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)
		With oHdr
			.nVersion = 2
			.nNumQuotes = listQuotes.Count
			.nPriceType = nPriceType
			.bTimeStamps = bTimeStamps
		End With

		oHdr.ToBinary(oWriter)

		For Each oTmp In listQuotes.Values
			' Take care of lame Metastock data
			' - Indexes' volume is always set to "1"
			If (oTmp.tSymbol.sSymbol.Substring(0,1)="$") Then
				oTmp.tQuote.fVolume = 0
			End If
			oTmp.ToBinary(oWriter, nPriceType, bTimeStamps)
		Next
	End Sub

	''' <summary>
	''' The non-generic SortedList indexer returns Nothing for a missing key, which selects the
	''' insert-only path. The source object replaces the destination entry. With timestamps on and
	''' equal quotes, the older posted date carries over. Symbols found only in dstQuotes are kept
	''' untouched.
	''' </summary>
	Public Sub UpdateQuotes(ByVal srcQuotes As SortedList, ByVal dstQuotes As SortedList, ByVal bTimeStamps As Boolean)
		Dim oSrcQuote As CSymbolQuote
		Dim oDstQuote As CSymbolQuote
		For Each oSrcQuote In srcQuotes.Values
			oDstQuote = dstQuotes.Item(oSrcQuote.tSymbol.sSymbol)
			If (oDstQuote IsNot Nothing) Then
				If (bTimeStamps AndAlso oDstQuote.tQuote.CompareTo(oSrcQuote.tQuote) = 0) Then
					' No changes, so preserve the original upload date
					oSrcQuote.dDatePosted = oDstQuote.dDatePosted
				End If
				' The old entry is removed first because Add would throw on the existing key.
				dstQuotes.Remove(oSrcQuote.tSymbol.sSymbol)
			End If
			dstQuotes.Add(oSrcQuote.tSymbol.sSymbol, oSrcQuote)
		Next
	End Sub
#End Region

#Region "Public implementation of Class Corrections"
	''' <summary>
	''' Same flow as LoadQuotes, but versions up to 3 are accepted and each record holds all
	''' corrections of one symbol.
	''' </summary>
	Public Function LoadCorrections(ByVal oStream As IO.MemoryStream, ByVal sCorrFile As String, ByVal sCountry As String, ByVal nType As CallaRo.enuSymbolType, ByRef bTimeStamps As Boolean, ByRef listCorrections As SortedList) As Boolean
		Dim oReader As IO.BinaryReader
		Dim tHdr As TypeCorrectionsHeader
		Dim oTmpCurrent As New CSymbolQuote()
		Dim oTmpCorrection As CSymbolCorrection

		oReader = New IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

		Try
			tHdr.FromBinary(oReader)
			If tHdr.nVersion > 3 Then
				Throw New ApplicationException(sCorrFile + ": Invalid file version (" + tHdr.nVersion.ToString + "). Possible corrupted file.")
			End If

			bTimeStamps = tHdr.bTimeStamps
			listCorrections = New SortedList(ListCapacity(tHdr.nNumCorrections, oStream))
			For i As Integer = 0 To tHdr.nNumCorrections-1
				oTmpCorrection = New CSymbolCorrection()

				oTmpCorrection.FromBinary(oReader, tHdr.nPriceType, tHdr.bTimeStamps)
				oTmpCorrection.tSymbol.sCountry = sCountry
				oTmpCorrection.tSymbol.nType = nType
				oTmpCorrection.tSymbol.sExchange = ""
				oTmpCorrection.tSymbol.sName = ""

				listCorrections.Add(oTmpCorrection.tSymbol.sSymbol, oTmpCorrection)
			Next
		Catch e As Exception
			HandleDecodingException("LoadCorrections", e, sCountry, nType, sCorrFile, enuFileType.enuCorrections)
		Finally
			If oReader IsNot Nothing Then
				oReader.Close()
				oReader = Nothing
			End If
		End Try

		Return True

	End Function

	''' <summary>
	''' Writes a version-3 header followed by one record per symbol.
	''' </summary>
	Public Sub SaveCorrections(ByVal oStream As IO.Stream, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean, ByVal listCorrections As SortedList)

		Dim oHdr As TypeCorrectionsHeader
		Dim oWriter As IO.BinaryWriter
		Dim oTmp As CSymbolCorrection

		oStream.Seek(0, IO.SeekOrigin.Begin)

		' Create the header
		oWriter = New IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)
		With oHdr
			.nVersion = 3
			.nNumCorrections = listCorrections.Count()
			.nPriceType = nPriceType
			.bTimeStamps = bTimeStamps
		End With

		oHdr.ToBinary(oWriter)

		For Each oTmp In listCorrections.Values
			' Take care of lame Metastock data
			' - Indexes' volume is always set to "1"
			If (oTmp.tSymbol.sSymbol.Substring(0,1)="$") Then
				' An index symbol's record holds several bars, so volume is zeroed in each of its
				' nNumCorrections bars.
				For i As Integer = 0 To oTmp.nNumCorrections-1
					oTmp.atCorrections(i).tBar.tQuote.fVolume = 0
				Next
			End If
			oTmp.ToBinary(oWriter, nPriceType, bTimeStamps)
		Next


	End Sub

	''' <summary>
	''' For a symbol in both lists, each source correction is offered to the destination's Add. Only
	''' the ones it accepts are stamped with dDatePosted (when bUpdateDatePosted is set) and count
	''' as a change. Unknown symbols are inserted whole, with every entry stamped. The default
	''' dDatePosted of Nothing is Date.MinValue. Example: three corrections of which the destination
	''' accepts one gives one stamped entry and True. If nothing is accepted and no symbol is new,
	''' the result is False.
	''' </summary>
	Public Function UpdateCorrections(ByVal srcCorrections As SortedList, ByVal dstCorrections As SortedList, Optional ByVal bUpdateDatePosted As Boolean = True, Optional ByVal dDatePosted As Date = Nothing) As Boolean
		Dim oSrcCorrection As CSymbolCorrection
		Dim oDstCorrection As CSymbolCorrection

		Dim bChanges As Boolean

		For Each oSrcCorrection In srcCorrections.Values
			oDstCorrection = dstCorrections.Item(oSrcCorrection.tSymbol.sSymbol)
			If (oDstCorrection IsNot Nothing) Then
				For i As Integer = 0 To oSrcCorrection.nNumCorrections-1
					If (oDstCorrection.Add(oSrcCorrection.atCorrections(i)) = True) Then
						If (bUpdateDatePosted = True) Then
							oSrcCorrection.atCorrections(i).dDatePosted = dDatePosted
						End If
						bChanges = True
					End If
				Next
			Else
				If (bUpdateDatePosted = True) Then
					For i As Integer = 0 To oSrcCorrection.nNumCorrections-1
						oSrcCorrection.atCorrections(i).dDatePosted = dDatePosted
					Next
				End If
				dstCorrections.Add(oSrcCorrection.tSymbol.sSymbol, oSrcCorrection)
				bChanges = True
			End If
		Next

		Return bChanges

	End Function
#End Region

#Region "Public implementation of Splits"
	''' <summary>
	''' Same flow as LoadQuotes with versions up to 2. Split records carry no price type, so
	''' FromBinary takes only the timestamp flag.
	''' </summary>
	Public Function LoadSplits(ByVal oStream As IO.MemoryStream, ByVal sSplitFile As String, ByVal sCountry As String, ByVal nType As CallaRo.enuSymbolType, ByRef bTimeStamps As Boolean, ByRef listSplits As SortedList) As Boolean
		Dim oReader As IO.BinaryReader
		Dim tHdr As TypeSplitsHeader
		Dim oTmpSplit As CSymbolSplit

		oReader = New IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

		Try
			tHdr.FromBinary(oReader)
			If tHdr.nVersion > 2 Then
				Throw New ApplicationException(sSplitFile + ": Invalid file version (" + tHdr.nVersion.ToString + "). Possible corrupted file.")
			End If

			bTimeStamps = tHdr.bTimeStamps
			listSplits = New SortedList(ListCapacity(tHdr.nNumSplits, oStream))
			For i As Integer = 0 To tHdr.nNumSplits-1
				oTmpSplit = New CSymbolSplit()
				oTmpSplit.FromBinary(oReader, tHdr.bTimeStamps)
				oTmpSplit.tSymbol.sCountry = sCountry
				oTmpSplit.tSymbol.nType = nType
				oTmpSplit.tSymbol.sExchange = ""
				oTmpSplit.tSymbol.sName = ""

				listSplits.Add(oTmpSplit.tSymbol.sSymbol, oTmpSplit)
			Next
		Catch e As Exception
			HandleDecodingException("LoadSplits", e, sCountry, nType, sSplitFile, enuFileType.enuSplits)
		Finally
			If (oReader IsNot Nothing) Then
				oReader.Close()
				oReader = Nothing
			End If
		End Try

		Return True

	End Function

	''' <summary>
	''' The split header holds version, count and timestamp flag but no price type.
	''' </summary>
	Public Sub SaveSplits(ByVal oStream As IO.Stream, ByVal bTimeStamps As Boolean, ByVal listSplits As SortedList)

		Dim oHdr As TypeSplitsHeader
		Dim oWriter As IO.BinaryWriter
		Dim oTmp As CSymbolSplit

		oStream.Seek(0, IO.SeekOrigin.Begin)

		' Create the header
		oWriter = New IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)
		With oHdr
			.nVersion = 2
			.nNumSplits = listSplits.Count()
			.bTimeStamps = bTimeStamps
		End With

		oHdr.ToBinary(oWriter)

		For Each oTmp In listSplits.Values
			oTmp.ToBinary(oWriter, bTimeStamps)
		Next

	End Sub

	''' <summary>
	''' Mirrors UpdateCorrections on atSplits and nNumSplits: True only if some split was accepted
	''' or a new symbol was inserted.
	''' </summary>
	Public Function UpdateSplits(ByVal srcSplits As SortedList, ByVal dstSplits As SortedList, Optional ByVal bUpdateDatePosted As Boolean = True, Optional ByVal dDatePosted As Date = Nothing) As Boolean
		Dim oSrcSplit As CSymbolSplit
		Dim oDstSplit As CSymbolSplit

		Dim bChanges As Boolean

		For Each oSrcSplit In srcSplits.Values
			oDstSplit = dstSplits.Item(oSrcSplit.tSymbol.sSymbol)
			If (oDstSplit IsNot Nothing) Then
				For i As Integer = 0 To oSrcSplit.nNumSplits-1
					If (oDstSplit.Add(oSrcSplit.atSplits(i)) = True) Then
						If (bUpdateDatePosted = True) Then
							oSrcSplit.atSplits(i).dDatePosted = dDatePosted
						End If
						bChanges = True
					End If
				Next
			Else
				If (bUpdateDatePosted = True) Then
					For i As Integer = 0 To oSrcSplit.nNumSplits-1
						oSrcSplit.atSplits(i).dDatePosted = dDatePosted
					Next
				End If
				dstSplits.Add(oSrcSplit.tSymbol.sSymbol, oSrcSplit)
				bChanges = True
			End If
		Next

		Return bChanges

	End Function
#End Region

#Region "Public implementation of Class History"
	''' <summary>
	''' Returns False with an empty array for an empty stream. Otherwise it reads the header,
	''' derives the bar count from the stream length and delegates to the reader overload. Because
	''' the reader is closed on both the success and the failure path, the stream is closed either
	''' way. The result is True only when at least one bar survived filtering.
	''' </summary>
	Public Function LoadHistory(ByVal oStream As IO.Stream, ByVal tSymbol As TypeSymbol, ByVal sFileName As String, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
		Dim oReader As IO.BinaryReader
		Dim tHdr As TypeHistHeader

		' Outputs are reset first, so every early return or failure leaves an empty array and a
		' zero count.
		nNumBars = 0
		ReDim atBars(-1)

		If (oStream.Length = 0) Then
			Return False
		End If

		oReader = New IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

		Try
			tHdr.FromBinary(oReader)
			If tHdr.nVersion > 2 Then
				Throw New ApplicationException(sFileName + ": Invalid file version (" + tHdr.nVersion.ToString + "). Possible corrupted file.")
			End If

			' This is the number of bars after the header. For example, nSize 64, bar size 32 and
			' length 160 give (160 - 64) \ 32 = 3 bars. The division is integral, so a partly
			' written last bar is not counted.
			Dim nBars As Integer = (oStream.Length - tHdr.nSize) \ TypeBar.Size(tHdr.nPriceType)

			LoadHistory(oReader, nBars, tHdr.nPriceType, atBars, nNumBars)

			oReader.Close()

		Catch e As Exception
			oReader.Close()
			HandleDecodingException("LoadHistory", e, tSymbol.sCountry, tSymbol.nType, sFileName, enuFileType.enuHistory)
		End Try

		Return (nNumBars > 0)

	End Function

	''' <summary>
	''' Reads nNumBarsToLoad bars from the reader's current position into slot nNumBars, which
	''' advances only when a bar is kept. A rejected bar's slot is therefore overwritten by the next
	''' read. Example: nonempty bars dated A, A, B keep A in slot 0; the second A lands in slot 1
	''' and is skipped; B overwrites slot 1 and is kept, giving 2 bars. Only neighbouring kept bars
	''' are compared, so repeated dates that are not adjacent both stay.
	''' </summary>
	Public Function LoadHistory(ByVal oReader As IO.BinaryReader, ByVal nNumBarsToLoad As Integer, ByVal nPriceType As enuPriceType, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean

		nNumBars = 0
		ReDim atBars(-1)

		If (oReader.BaseStream.Length = 0) Then
			Return False
		End If

		ReDim atBars(nNumBarsToLoad-1)

		nNumBars = 0
		For i As Integer = 0 To nNumBarsToLoad-1
			atBars(nNumBars).FromBinary(oReader, nPriceType)

			' If the new bar is empty, don't insert it
			If ((atBars(nNumBars).tQuote.IsEmpty(nPriceType))) Then
				Continue For
			End If

			' Check for duplicates
			If ((nNumBars > 0) AndAlso (CompareDates(atBars(nNumBars).dDate, atBars(nNumBars - 1).dDate) = 0)) Then
				Continue For
			End If

			nNumBars += 1
		Next

		' Something's fishy...
		If (nNumBars <> nNumBarsToLoad) Then
			' Trims the array to the kept bars. When none were kept, ReDim to -1 leaves an empty
			' array.
			ReDim Preserve atBars(nNumBars-1)
		End If

		Return (nNumBars > 0)

	End Function

	''' <summary>
	''' Appends the bars, fills tInfo with symbol, date range, previous close and last quote, and
	''' returns the stream length. With nNumBars = 0 it returns 0 without touching the stream or
	''' tInfo.
	''' </summary>
	Public Function SaveHistory(ByVal oStream As IO.Stream, ByVal tSymbol As TypeSymbol, ByVal sFileName As String, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByRef tInfo As TypeHistoryInfo) As Long
		Dim oHdr As TypeHistHeader
		Dim oWriter As IO.BinaryWriter = Nothing
		Dim oReader As IO.BinaryReader = Nothing

		If (nNumBars = 0) Then
			Return 0
		End If

		oWriter = New IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)

		Try
			' This price type is used only when creating a file. For an existing file the bars are
			' written with the price type from its stored header.
			Dim nPriceType As enuPriceType = modPrilaVikStorage.SymbolTypeToPriceType(tSymbol.nType)

			tInfo.tSymbol = tSymbol
			' "N/A" fills only tInfo's symbol name; a new header is written from tSymbol as
			' passed.
			If (tInfo.tSymbol.sName Is Nothing OrElse tInfo.tSymbol.sName.Length = 0) Then
				tInfo.tSymbol.sName = "N/A"
			End If

			If (oStream.Length = 0) Then

				' Create the header
				oHdr.nVersion = 2
				oHdr.nPriceType = nPriceType
				oHdr.tSymbol = tSymbol
				oHdr.ToBinary(oWriter)

				tInfo.dStartDate = atBars(0).dDate
				' For a new file the previous close is the second-to-last new bar. Example: with 5
				' bars it is atBars(3).fClose; a single bar uses its own close.
				If (nNumBars > 1) Then
					tInfo.fPrevClose = atBars(nNumBars - 2).tQuote.fClose
				Else
					tInfo.fPrevClose = atBars(nNumBars - 1).tQuote.fClose
				End If

			Else
				' For an existing file, the header and first stored bar give the start date, and
				' the previous close comes from the last stored bar.
				oReader = New IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

				' Get the existing header from the file
				oHdr.FromBinary(oReader)
				Dim tLastBar As TypeBar

				' Get the first bar from the file
				tLastBar.FromBinary(oReader, oHdr.nPriceType)
				tInfo.dStartDate = tLastBar.dDate

				' Read the last bar from the file
				oStream.Seek(-1*(TypeBar.Size(oHdr.nPriceType)), IO.SeekOrigin.End)
				tLastBar.FromBinary(oReader, oHdr.nPriceType)

				tInfo.fPrevClose = tLastBar.tQuote.fClose
			End If

			' Now write each bar
			For i As Integer = 0 To nNumBars-1
				atBars(i).ToBinary(oWriter, oHdr.nPriceType)
			Next

			tInfo.dEndDate = atBars(nNumBars-1).dDate
			tInfo.tLastBar = atBars(nNumBars-1).tQuote

			' Length is read here, before Finally closes the writer and with it the stream.
			Return oStream.Length

		Finally
			If (oWriter IsNot Nothing) Then
				oWriter.Close()
			End If
			If (oReader IsNot Nothing) Then
				oReader.Close()
			End If
		End Try
	End Function
#End Region

#Region "EOD Header Processing"

	' Save Corporate Actions Header
	Public Sub SaveCorporateActionsRecord(ByVal oWriter As IO.StreamWriter, ByVal oRow As Data.DataRow, ByVal sExceptColumns As String)

		Dim tDataType As Type
		Dim sHeader As String = Nothing
		' Exclusion names are uppercased to match the uppercased column names in the patterns
		' below.
		sExceptColumns = sExceptColumns.ToUpper


		' Flushing makes BaseStream.Length include text this writer has buffered. The header is
		' written only when the stream is still empty, so the first row written fixes the file's
		' columns.
		oWriter.Flush()
		If (oWriter.BaseStream.Length=0) Then
			' Create the header (applicable to splits dividends versions 2005.1)
			oWriter.WriteLine("Version=2005.1")

			For i As Integer = 0 To oRow.Table.Columns.Count - 1
				' Exclusion matches whole names, ignoring case. With "ID,DATEPOSTED", a column named
				' "DATE" is kept.
				If Not System.Text.RegularExpressions.Regex.IsMatch(sExceptColumns, "(?<!\w)" & System.Text.RegularExpressions.Regex.Escape(oRow.Table.Columns.Item(i).ColumnName.ToUpper) & "(?!\w)") Then
					tDataType = oRow.Table.Columns.Item(i).DataType
					' Each header field is Name:Tag; strings add their MaxLength. Example: a
					' string column Symbol with MaxLength 12 gives "Symbol:S:12".
					sHeader &= oRow.Table.Columns.Item(i).ColumnName
					If (tDataType Is GetType(System.DateTime)) Then
						sHeader &= ":D"
					ElseIf (tDataType Is GetType(System.String)) Then
						sHeader &= ":S:" & oRow.Table.Columns.Item(i).MaxLength
					ElseIf (tDataType Is GetType(System.Int32)) Then
						sHeader &= ":I"
					ElseIf (tDataType Is GetType(System.Single)) Then
						sHeader &= ":F"
					ElseIf (tDataType Is GetType(System.Int16)) Then
						sHeader &= ":I"
					Else
						Throw New System.ApplicationException(String.Format("Column type not handled: {0}", tDataType))
					End If

					sHeader &= FIELD_SEP
				End If
			Next
			' Drops the trailing separator. Example: "A:D|B:F|" becomes "A:D|B:F".
			sHeader = sHeader.Substring(0, sHeader.Length - 1)
			oWriter.WriteLine(sHeader)
		End If


		' Add record (applicable to splits dividends versions 2005.1)
		Dim sDataLine As String = ""
		For i As Integer = 0 To oRow.Table.Columns.Count - 1
			If Not System.Text.RegularExpressions.Regex.IsMatch(sExceptColumns, "(?<!\w)" & System.Text.RegularExpressions.Regex.Escape(oRow.Table.Columns.Item(i).ColumnName.ToUpper) & "(?!\w)") Then
				' A DBNull value writes nothing, but the separator is still appended, so columns
				' stay aligned. Example: three kept columns with a null middle value give "x||z".
				If Not IsDBNull(oRow.Item(oRow.Table.Columns.Item(i).ColumnName)) Then
					tDataType = oRow.Table.Columns.Item(i).DataType
					If (tDataType Is GetType(System.DateTime)) Then
						sDataLine &= DateFormatToUS(CDate(oRow.Item(oRow.Table.Columns.Item(i).ColumnName)))
					ElseIf (tDataType Is GetType(System.String)) Then
						sDataLine &= CStr(oRow.Item(oRow.Table.Columns.Item(i).ColumnName))
					ElseIf (tDataType Is GetType(System.Int32)) Then
						sDataLine &= NumericToUS(CInt(oRow.Item(oRow.Table.Columns.Item(i).ColumnName)))
					ElseIf (tDataType Is GetType(System.Single)) Then
						sDataLine &= NumericToUS(CSng(oRow.Item(oRow.Table.Columns.Item(i).ColumnName)))
					ElseIf (tDataType Is GetType(System.Int16)) Then
						sDataLine &= NumericToUS(CSng(oRow.Item(oRow.Table.Columns.Item(i).ColumnName)))
					Else
						Throw New System.ApplicationException(String.Format("Column type not handled: {0}", tDataType))
					End If
				End If
				sDataLine &= FIELD_SEP
			End If
		Next
		sDataLine = sDataLine.Substring(0, sDataLine.Length - 1)
		oWriter.WriteLine(sDataLine)

	End Sub

	''' <summary>
	''' Writes a rename line "R|old|new|date". It throws when the stream is still empty, because a
	''' rename needs the header written by the DataRow overload first.
	''' </summary>
	Public Sub SaveCorporateActionsRecord(ByVal oWriter As IO.StreamWriter, ByVal sOldSymbol As String, ByVal sNewSymbol As String, ByVal dRenameDate As Date)

		oWriter.Flush()
		If (oWriter.BaseStream.Length = 0) Then
			Throw New System.ApplicationException("SaveCorporateActionsRecord: Unexpected rename operation")
		End If

		' Add record (applicable to splits dividends versions 2005.1)
		Dim sDataLine = String.Format("R|{0}|{1}|{2}", sOldSymbol, sNewSymbol, DateFormatToUS(dRenameDate))
		oWriter.WriteLine(sDataLine)

	End Sub
	''' <summary>
	''' The caller's line is expected to end with a separator, which is dropped after the "I|"
	''' prefix is added. Example: "X|1|" becomes "I|X|1".
	''' </summary>
	Public Sub SaveDataRecord(ByVal oWriter As IO.StreamWriter, ByVal sDataLine As String)
		' Add record (applicable to data of versions 1.0)
		sDataLine = "I|" & sDataLine

		sDataLine = sDataLine.Substring(0, sDataLine.Length - 1)
		oWriter.WriteLine(sDataLine)

	End Sub
	''' <summary>
	''' Same as SaveDataRecord but with the "U|" prefix.
	''' </summary>
	Public Sub SaveFundamentalsRecord(ByVal oWriter As IO.StreamWriter, ByVal sDataLine As String)
		' Add record (fundamentals versions 1.0)
		sDataLine = "U|" & sDataLine

		sDataLine = sDataLine.Substring(0, sDataLine.Length - 1)
		oWriter.WriteLine(sDataLine)

	End Sub
	''' <summary>
	''' sDataLine starts as Nothing, which VB concatenation treats as empty. Each field appends its
	''' value and a separator, and SaveFundamentalsRecord strips the final one.
	''' </summary>
	Public Sub SaveFundamentalsRecord(ByVal oWriter As IO.StreamWriter, ByVal drRow As DataRow, ByVal dccColumns As DataColumnCollection)

		Dim odColumn As DataColumn
		Dim sDataLine As String


		For Each odColumn In dccColumns
			SaveFundamentalsInfoField(drRow(odColumn), sDataLine)
		Next

		SaveFundamentalsRecord(oWriter, sDataLine)


	End Sub
	''' <summary>
	''' Writes the version line and one tag per column whose Ordinal is at most nLastField. Example:
	''' nLastField = 1 covers only the first two columns. The leading "Operation:S:1" describes the
	''' one-letter operation field that the record writers put first. Here Int64 and Double map to N
	''' and Decimal maps to F, and every tag ends in a colon.
	''' </summary>
	Public Sub SaveHeaderData(ByVal oWriter As IO.StreamWriter, ByVal nLastField As Integer, ByVal dccColumns As DataColumnCollection)

		Dim sHeader As String
		Dim oColumn As DataColumn

		' Create the header
		oWriter.WriteLine("Version=2005.1")
		sHeader = "Operation:S:1|"
		For Each oColumn In dccColumns
			Dim tDataType As Type = oColumn.DataType
			If oColumn.Ordinal <= nLastField Then
				sHeader &= oColumn.ColumnName
				Select Case True
					Case tDataType.Equals(GetType(System.Boolean))
						sHeader &= ":B:"
					Case tDataType.Equals(GetType(System.DateTime))
						sHeader &= ":D:"
					Case tDataType.Equals(GetType(System.String))
						sHeader &= (":S:" & oColumn.MaxLength.ToString())
					Case tDataType.Equals(GetType(System.Int64))
						sHeader &= ":N:"
					Case tDataType.Equals(GetType(System.Int32))
						sHeader &= ":I:"
					Case tDataType.Equals(GetType(System.Int16))
						sHeader &= ":I:"
					Case tDataType.Equals(GetType(System.Single))
						sHeader &= ":F:"
					Case tDataType.Equals(GetType(System.Decimal))
						sHeader &= ":F:"
					Case tDataType.Equals(GetType(System.Double))
						sHeader &= ":N:"
					Case tDataType.Equals(GetType(System.DBNull))
						Throw New System.ApplicationException(TL("Data type not handled[%1]", oColumn.DataType.ToString()))
					Case Else
						Throw New System.ApplicationException(TL("Data type not handled[%1]", oColumn.DataType.ToString()))
				End Select

				sHeader &= FIELD_SEP
			End If
		Next
		sHeader = sHeader.Substring(0, sHeader.Length - 1)
		oWriter.WriteLine(sHeader)

	End Sub
	''' <summary>
	''' Appends one value plus a separator to sDataList. A Boolean goes through CInt, which gives -1
	''' for True in VB, and Math.Abs turns that into 1; False gives 0. DBNull leaves sDataLine as
	''' Nothing, yielding an empty field. Strings are trimmed. Dates use ServerDateFormatToUS.
	''' </summary>
	Public Sub SaveFundamentalsInfoField(ByVal oField As Object, ByRef sDataList As String)

		Dim sDataLine As String = Nothing

		Select Case True
			Case oField.GetType.Equals(GetType(System.Boolean))
				sDataLine = NumericToUS(Math.Abs(CInt(oField)))
			Case oField.GetType().Equals(GetType(System.DateTime))
				sDataLine = ServerDateFormatToUS(DirectCast(oField, Date))
			Case oField.GetType().Equals(GetType(System.String))
				sDataLine = (CStr(oField)).Trim()
			Case oField.GetType().Equals(GetType(System.Int64))
				sDataLine = NumericToUS(CLng(oField))
			Case oField.GetType().Equals(GetType(System.Int32))
				sDataLine = NumericToUS(CInt(oField))
			Case oField.GetType().Equals(GetType(System.Int16))
				sDataLine = NumericToUS(CInt(oField))
			Case oField.GetType().Equals(GetType(System.Single))
				sDataLine = NumericToUS(CSng(oField))
			Case oField.GetType().Equals(GetType(System.Decimal))
				sDataLine = NumericToUS(CDec(oField))
			Case oField.GetType().Equals(GetType(System.Double))
				sDataLine = NumericToUS(CDbl(oField))
			Case oField.GetType.Equals(GetType(System.DBNull))
			Case Else
				Throw New System.ApplicationException(TL("Data type not handled[%1]", oField.GetType().ToString()))
		End Select

		sDataList &= sDataLine & FIELD_SEP

	End Sub
	''' <summary>
	''' Walks the columns with nIndex as the index into the three parallel arrays, which need at
	''' least as many entries as dccColumns. Names come from asColumnNames. Tags follow the runtime
	''' type of the row's value rather than the column's DataType. A separator goes only between
	''' columns, so nothing is stripped afterwards.
	''' </summary>
	Public Sub SaveFundamentalsHeaderAsBinary(ByVal oBinWriter As IO.BinaryWriter, ByVal asColumnNames() As String, ByVal asColumnTypes() As String, ByVal asColumnLen() As Integer, ByVal drRow As DataRow, ByVal dccColumns As DataColumnCollection)

		Dim nIndex As Integer
		Dim nLast As Integer
		nLast = asColumnTypes.Length - 1

		modPrilaVikStorage.StringToBinary("Version=2005.1", oBinWriter)
		modPrilaVikStorage.StringToBinary(vbCrLf, oBinWriter)
		modPrilaVikStorage.StringToBinary("Operation:S:1|", oBinWriter)
		Dim oColumn As DataColumn

		For Each oColumn In dccColumns
			modPrilaVikStorage.StringToBinary(asColumnNames(nIndex).ToString(), oBinWriter)
			Select Case True
				Case drRow(oColumn).GetType().Equals(GetType(System.Boolean))
					modPrilaVikStorage.StringToBinary(":B:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.DateTime))
					modPrilaVikStorage.StringToBinary(":D:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.String))
					modPrilaVikStorage.StringToBinary((":S:" & asColumnLen(nIndex).ToString()), oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.Int64))
					modPrilaVikStorage.StringToBinary(":L:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.Int32))
					modPrilaVikStorage.StringToBinary(":I:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.Int16))
					modPrilaVikStorage.StringToBinary(":I:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.Single))
					modPrilaVikStorage.StringToBinary(":F:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.Decimal))
					modPrilaVikStorage.StringToBinary(":N:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.Double))
					modPrilaVikStorage.StringToBinary(":N:", oBinWriter)
				Case drRow(oColumn).GetType().Equals(GetType(System.DBNull))
					' A null value falls back to the column's type name. Example: "bigint" gives
					' ":L:", "int" ":I:", "real" ":F:", and any other name ":X:".
					If (asColumnTypes(nIndex).CompareTo("bigint") = 0) Then
						modPrilaVikStorage.StringToBinary((":L:"), oBinWriter)
					ElseIf (asColumnTypes(nIndex).CompareTo("int") = 0) Then
						modPrilaVikStorage.StringToBinary((":I:"), oBinWriter)
					ElseIf (asColumnTypes(nIndex).CompareTo("real") = 0) Then
						modPrilaVikStorage.StringToBinary((":F:"), oBinWriter)
					Else
						modPrilaVikStorage.StringToBinary((":X:"), oBinWriter)
					End If
			End Select
			If nIndex < dccColumns.Count - 1 Then
				modPrilaVikStorage.StringToBinary("|", oBinWriter)
			End If

			nIndex += 1
		Next
		modPrilaVikStorage.StringToBinary(vbCrLf, oBinWriter)
	End Sub
	''' <summary>
	''' Concatenates the key list and data line after "U|", drops the final separator and ends the
	''' record with CRLF.
	''' </summary>
	Public Sub SaveFundamentalsRecordAsBinary(ByVal oBinWriter As IO.BinaryWriter, ByVal sDataKeyList As String, ByVal sDataLine As String)

		Dim asciiEncode As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding
		' Add record (fundamentals versions 1.0)
		sDataLine = "U|" & sDataKeyList & sDataLine
		sDataLine = sDataLine.Substring(0, sDataLine.Length - 1)
		modPrilaVikStorage.StringToBinary(sDataLine, oBinWriter)
		modPrilaVikStorage.StringToBinary(vbCrLf, oBinWriter)
	End Sub
	''' <summary>
	''' Fields go straight to the stream, each followed by a separator. Nothing strips the last one,
	''' so the record ends "|" before its CRLF.
	''' </summary>
	Public Sub SaveFundamentalsRecordAsBinary(ByVal oBinWriter As IO.BinaryWriter, ByVal drRow As DataRow, ByVal dccColumns As DataColumnCollection)

		Dim odColumn As DataColumn
		Dim sDataLine As String


		modPrilaVikStorage.StringToBinary("U|", oBinWriter)
		For Each odColumn In dccColumns
			sDataLine = String.Empty
			SaveFundamentalsInfoFieldAsBinary(oBinWriter, drRow(odColumn))
		Next
		modPrilaVikStorage.StringToBinary(vbCrLf, oBinWriter)
	End Sub
	''' <summary>
	''' Dates and strings are wrapped in single quotes, with strings passed through SQLFixup.
	''' Booleans become "True" or "False" via CStr. A DBNull value writes just the separator.
	''' </summary>
	Public Sub SaveFundamentalsInfoFieldAsBinary(ByVal oBinWriter As IO.BinaryWriter, ByVal oField As Object)

		Dim sDataLine As String

		Select Case True
			Case oField.GetType().Equals(GetType(System.Boolean))
				sDataLine = CStr(oField)
			Case oField.GetType().Equals(GetType(System.DateTime))
				sDataLine = ("'" & DateFormatToUS(CDate(oField)) & "'")
			Case oField.GetType().Equals(GetType(System.String))
				sDataLine = ("'" & PelviLix.modDBUtils.SQLFixup(CStr(oField)) & "'")
			Case oField.GetType().Equals(GetType(System.Int64))
				sDataLine = NumericToUS(CLng(oField))
			Case oField.GetType().Equals(GetType(System.Int32))
				sDataLine = NumericToUS(CInt(oField))
			Case oField.GetType().Equals(GetType(System.Int16))
				sDataLine = NumericToUS(CInt(oField))
			Case oField.GetType().Equals(GetType(System.Single))
				sDataLine = NumericToUS(CSng(oField))
			Case oField.GetType().Equals(GetType(System.Decimal))
				sDataLine = NumericToUS(CDec(oField))
			Case oField.GetType.Equals(GetType(System.DBNull))
			Case Else
				Throw New System.ApplicationException(String.Format("Data type not handled:"))
		End Select

		sDataLine = sDataLine & FIELD_SEP
		modPrilaVikStorage.StringToBinary(sDataLine, oBinWriter)

	End Sub
	''' <summary>
	''' Same output as the text SaveFundamentalsRecord: a "U|" prefix and the trailing separator
	''' dropped.
	''' </summary>
	Public Sub UpdateDataRecord(ByVal oWriter As IO.StreamWriter, ByVal sDataLine As String)
		' Add record (applicable to data of versions 1.0)
		sDataLine = "U|" & sDataLine

		sDataLine = sDataLine.Substring(0, sDataLine.Length - 1)
		oWriter.WriteLine(sDataLine)

	End Sub

#End Region

	' Initial list capacity for a record count read from a file header; every record takes at least one byte of the stream
	Private Shared Function ListCapacity(ByVal nCount As Long, ByVal oStream As IO.Stream) As Integer
		' -1 makes the SortedList constructor throw, so a negative count reaches the caller's
		' Catch and its handler.
		If (nCount < 0) Then
			Return -1
		End If
		' Without a length to compare against, the list starts empty and grows as records are
		' added.
		If (Not oStream.CanSeek) Then
			Return 0
		End If
		' Example: a header claiming 1,000,000 records in a 4,096-byte stream gives capacity
		' 4,096.
		Return CInt(Math.Min(nCount, oStream.Length))
	End Function

	''' <summary>
	''' Returns False only for ThreadAbortException and OutOfMemoryException, and True for every
	''' other exception.
	''' </summary>
	Protected Function IsDecodingException(ByVal e As Exception) As Boolean
		Return Not(TypeOf (e) Is System.Threading.ThreadAbortException Or TypeOf (e) Is System.OutOfMemoryException)
	End Function

	' Common decoding error handler
	MustOverride Friend Sub HandleDecodingException(ByVal sSource As String, ByVal e As Exception, ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sFileName As String, ByVal nFileType As modPrilaVikStorage.enuFileType)
	''' <summary>
	''' Linear search returning the index of the first equal entry, or -1 when none matches;
	''' bIgnoreCase is passed to String.Compare.
	''' </summary>
	Protected Shared Function FindString(ByVal asValues() As String, ByVal sValue As String, ByVal bIgnoreCase As Boolean) As Integer
		For i As Integer = 0 To asValues.Length-1
			If (String.Compare(asValues(i), sValue, bIgnoreCase) = 0) Then
				Return i
			End If
		Next
		Return -1
	End Function

	''' <summary>
	''' Builds two-digit month and day and a four-digit year separated by "/". Hours, minutes and
	''' seconds are added only when the time of day is nonzero, so a midnight value prints as the
	''' date alone.
	''' </summary>
	Public Shared Function ServerDateFormatToUS(ByVal dDate As Date) As String
		Dim sDate As String
		sDate = Format(Month(dDate), "00") & "/" & Format(dDate.Day, "00") & "/" & Format(dDate.Year, "0000")
		If (dDate.TimeOfDay.Ticks <> 0) Then
			sDate &= " " & Format(dDate.Hour, "00") & ":" & Format(dDate.Minute, "00") & ":" & Format(dDate.Second, "00")
		End If
		Return sDate
	End Function

	''' <summary>
	''' Produces the same text as ServerDateFormatToUS. It is the form used by the corporate-action
	''' writers and the binary field writer.
	''' </summary>
	Private Function DateFormatToUS(ByVal dDate As Date) As String

		Dim sDate As String

		sDate = Format(Month(dDate), "00") & "/" & Format(DateAndTime.Day(dDate), "00") & "/" & Format(Year(dDate), "0000")

		If dDate.TimeOfDay.CompareTo(TimeSpan.Zero) <> 0 Then
			sDate = sDate & " " & Format(dDate.Hour, "00") & ":" & Format(dDate.Minute, "00") & ":" & Format(dDate.Second, "00")
		End If

		Return sDate
	End Function
End Class
