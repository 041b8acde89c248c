' Imports price bars from delimited text files through the host's data interface. LoadData takes
' its settings from the dialog shown by Initialize, or from its own arguments when there is no UI.
' ParseFile then reads one file, or ParseMultipleFile reads every file in a folder, line by line.
' The first line fixes the column layout from the file's header or the configured default header.
' It sets mnFieldCount, mbHasHeader, mbAllValidFields and moValidField, which ReadFields relies on
' for each later line. Each line becomes one bar through LoadDates and LoadDataIntoQuoteInfo, and
' the bars are then sorted, reduced to one per date and returned as parallel arrays.
Imports System.Globalization
Imports System.IO
Imports CallaRo
Imports PelviLix
<ComClass("4C1EE358-FF7D-4AA8-807E-8CD9043E580D", "740F34BC-1BA6-44BB-8E09-FA5B2413DF1F")>
Partial Public Class CLSCSV
    Implements CallaRo.ICyleZa,
               IDisposable

#Region "Private API Declarations"

    ''' <summary>
    ''' Import dialog; it is created and disposed within each Initialize call, so it is usable only
    ''' during that call.
    ''' </summary>
    Private moFrm As frmFileImportData
    ''' <summary>
    ''' Supplies the time zone manager used by AdjustTimeZone and by the advanced settings dialog.
    ''' </summary>
    Private moTradePeriodMgr As PelviLix.ITradePeriodMgr
    ''' <summary>
    ''' Per-import choices: symbol, period, compression, file or folder, date range, and the
    ''' partial, single and combine flags. The dialog fills it in Initialize, and without UI
    ''' LoadData overwrites it from its arguments.
    ''' </summary>
    Private moSettings As FileImportSettings
    ''' <summary>
    ''' Parsing options: separator, default header, date format and its auto-detection, source time
    ''' zone, and whether intraday stamps mark the bar open.
    ''' </summary>
    Private moAdvancedSettings As FileImportAdvancedSettings
    ''' <summary>
    ''' When False, LoadData takes symbol, period, compression and path from its own arguments
    ''' instead of the dialog values.
    ''' </summary>
    Private mbUserInterface As Boolean
    ''' <summary>
    ''' Passed to both dialogs for loading and saving settings; released by Dispose.
    ''' </summary>
    Private moIni As CIni
    ''' <summary>
    ''' Set only when Initialize ends with OK; until then LoadData and ShowSettings re-run
    ''' Initialize without UI.
    ''' </summary>
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Positions, within the header, of the recognised and not repeated column names.
    ''' SaveValidFields fills it, and ReadValidFields uses it to pick which columns of each line to
    ''' keep.
    ''' </summary>
    Private moValidField As ArrayList = New ArrayList
    ''' <summary>
    ''' Indexed 0 Date, 1 Time, 2 High, 3 Low, 4 Close, 5 Open, 6 Volume, 7 OpenInt. LoadDates and
    ''' LoadDataIntoQuoteInfo look columns up by these fixed indexes, so the order must stay as
    ''' filled in the constructor.
    ''' </summary>
    Private msHeaderLong(7) As String
    Private msHeaderShort(7) As String
    ''' <summary>
    ''' Same names, with one combined DateTime column at index 0 in place of Date and Time.
    ''' </summary>
    Private MsHeaderDTLong(6) As String
    Private msHeaderDTShort(6) As String


    'using this variables as globals to save computing again in loadata
    Private mnFieldCount As Integer
    ''' <summary>
    ''' Set True by ParserFirstLine once a header line is found, and not cleared elsewhere in the
    ''' class. While True, columns are found by name in row 0 and data rows start at row 1.
    ''' </summary>
    Private mbHasHeader As Boolean = False
    ''' <summary>
    ''' Cleared when a header has more columns than the table's eight slots, or has unknown or
    ''' repeated columns. ReadFields then keeps only the moValidField columns, packed to the left.
    ''' </summary>
    Private mbAllValidFields As Boolean = True
    ''' <summary>
    ''' Cultures for day-first and month-first parsing, created on first use by AddDateToDate.
    ''' </summary>
    Private mEN_US As CultureInfo
    Private mEN_GB As CultureInfo
    ''' <summary>
    ''' Set per file from its first data line when auto-detection is on. AddDateToDate and
    ''' AddDTToDate prefer it over the configured format only while it is non-empty.
    ''' </summary>
    Private msDetectedDateFormat As String 'empty mean no date detected yet
    Private mnSortOrder As enuSortOrder

    ''' <summary>
    ''' Fills the column-name tables in the order the rest of the class indexes them; reordering
    ''' them breaks the fixed indexes in LoadDates and LoadDataIntoQuoteInfo.
    ''' </summary>
    Public Sub New()
        msHeaderLong = New String() {"Date", "Time", "High", "Low", "Close", "Open", "Volume", "OpenInt"}
        msHeaderShort = New String() {"D", "T", "H", "L", "C", "O", "V", "OI"}
        MsHeaderDTLong = New String() {"DateTime", "High", "Low", "Close", "Open", "Volume", "OpenInt"}
        msHeaderDTShort = New String() {"DT", "H", "L", "C", "O", "V", "OI"}
        msDetectedDateFormat = ""
        mnSortOrder = enuSortOrder.enuInvalid
    End Sub

    ''' <summary>
    ''' Releases only the ini object, because Initialize has already disposed the import form.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If moIni IsNot Nothing Then
            moIni.Dispose()
            moIni = Nothing
        End If
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Loads the saved settings into the import form and, with bUserInterface, shows it modally;
    ''' without UI the saved settings are taken as if OK had been pressed. On OK the values are
    ''' copied into moSettings and moAdvancedSettings and saved back only when the dialog was shown,
    ''' and the non-UI path turns partial-file filtering off. On Cancel the instance stays
    ''' uninitialised and False is returned.
    ''' </summary>
    Public Function Initialize(oTradePeriodMgr As PelviLix.ITradePeriodMgr, oDp As CallaRo.IOTDPMgr, bUserInterface As Boolean) As Boolean
        Dim eResult As DialogResult

        moIni = New CIni(UserAppPath & "\OT.otd", "Ini")

        moTradePeriodMgr = oTradePeriodMgr

        mbUserInterface = bUserInterface
        ' ExportToCSV writes its combined files into this folder, so it is created up front.
        If Directory.Exists(UserAppPath & "\ImportData") = False Then Directory.CreateDirectory(UserAppPath & "\ImportData")

        moFrm = New frmFileImportData
        moFrm.InitForm(oTradePeriodMgr, oDp, moIni)
        moFrm.LoadSettings()

        If bUserInterface Then eResult = moFrm.ShowDialog() Else eResult = Windows.Forms.DialogResult.OK

        If eResult = Windows.Forms.DialogResult.OK Then
            mbInitialized = True
            moFrm.GetValue(moSettings)
            moAdvancedSettings = moFrm.AdvancedSettings
            If bUserInterface Then
                moFrm.SaveSettings()
            Else
                moSettings.bPartialFile = False
            End If
        End If

        ' The form is disposed on both OK and Cancel; the settings needed later were copied out
        ' above.
        moFrm.Dispose()

        Return eResult = DialogResult.OK
    End Function

    ''' <summary>
    ''' Makes sure settings exist, initialising silently if needed, then lets the user edit the
    ''' advanced settings. The edited values are written to the ini only when the dialog reports
    ''' bSave.
    ''' </summary>
    Public Sub ShowSettings()
        Dim frmAdvSetting As New frmFileImportDataAdvanced
        Dim bSave As Boolean

        If mbInitialized = False Then Initialize(goTradePeriodMgr, Nothing, False)

        frmAdvSetting.InitForm(moTradePeriodMgr.TimeZoneMgr, moAdvancedSettings)

        If frmAdvSetting.ShowDialog = Windows.Forms.DialogResult.OK Then
            frmAdvSetting.GetValue(moAdvancedSettings, bSave)
            If bSave Then frmFileImportData.SaveAdvancedSettings(moIni, moAdvancedSettings)
        End If
    End Sub

    ''' <summary>
    ''' Parses every file in the configured folder, whatever its extension, and appends each file's
    ''' bars after the previous ones. One failing file aborts the whole run with False, and False is
    ''' also returned when no file yields a bar. Bars are not merged by date here, since LoadData
    ''' sorts and removes duplicates afterwards.
    ''' </summary>
    Private Function ParseMultipleFile(ByRef atBars() As TypeBarInfo) As Boolean
        Dim atBarsTemp() As TypeBarInfo
        ReDim atBars(-1)

        Dim oDI As DirectoryInfo
        oDI = New DirectoryInfo(moSettings.sDirectoryName)
        If oDI.Exists = False Then Return False

        Dim afi() As FileInfo = oDI.GetFiles("*.*")

        For nFile As Integer = 0 To afi.Length - 1
            StatusMessage(String.Format("Parsing {0} file ({1} of {2})...", afi(nFile).Name, nFile + 1, afi.Length))
            If ParseFile(afi(nFile).FullName, atBarsTemp) = False Then Return False

            ' Grows the result by this file's bar count and copies the new bars into the tail. For
            ' example, 300 existing plus 50 new gives 350 slots, with the copy starting at 300.
            ReDim Preserve atBars(atBars.Length + atBarsTemp.Length - 1)
            Array.Copy(atBarsTemp, 0, atBars, atBars.Length - atBarsTemp.Length, atBarsTemp.Length)
        Next

        Return atBars.Length <> 0
    End Function

    ''' <summary>
    ''' Streams one file into bars without holding its whole text in memory. asFields has eight
    ''' columns of two rows: row 0 holds the names set from the first line, and row 1 is overwritten
    ''' by each data line, so LoadDates yields exactly one date per line. A bad header, date or
    ''' value shows a message and returns False. Partial-file mode can stop reading early once the
    ''' dates pass the requested range.
    ''' </summary>
    Private Function ParseFile(sFileName As String, ByRef atBarInfo() As TypeBarInfo) As Boolean
        Dim asFields(7)() As String
        Dim oSR As StreamReader
        Dim sLine As String
        Dim adDates() As Date
        Dim bFirstLine As Boolean = True
        Dim bAutoDetectDateDone, bAddToArray As Boolean
        Dim nLineCount As Integer
        Dim nBarIndex As Integer
        Dim nEstimatedRecords As Integer
        Dim dTmp As DateTime
        Dim nSortOrder As enuSortOrder = enuSortOrder.enuInvalid

        ' A missing file returns False without a message, so the caller only sees a zero result.
        If File.Exists(sFileName) = False OrElse sFileName = String.Empty Then Return False

        mnSortOrder = enuSortOrder.enuInvalid
        'initialize fields
        For nField As Integer = 0 To 7
            ' Two slots per column: 0 for the column name, 1 for the current line's value.
            ReDim asFields(nField)(1)
        Next

        oSR = New StreamReader(sFileName)
        Try
            ReDim atBarInfo(-1)

            sLine = oSR.ReadLine()
            While sLine IsNot Nothing
                sLine = sLine.Trim
                ' Blank lines, and lines starting with a control character, are skipped and do not
                ' count as the first line.
                If sLine.Length > 0 AndAlso Char.IsControl(sLine, 0) = False Then
                    If bFirstLine Then
                        'first line is special, could be the default fields or the file column header or actual data (if user didn't check the file has header)
                        If ParseHeader(sLine, asFields) = False Then
                            MsgBox(TL("Invalid default format, please make sure you set the file header properly"), MsgBoxStyle.Information, TL("Invalid File Format"))
                            Return False
                        End If
                        bFirstLine = False
                        ' A header line is never loaded as a bar; a first line of bars read under the
                        ' default header is.
                        bAddToArray = Not IsFieldsHeader(sLine, moAdvancedSettings.sSeparator)
                        If bAddToArray Then ReadFields(1, moAdvancedSettings.sSeparator, sLine, asFields)
                    Else
                        ReadFields(1, moAdvancedSettings.sSeparator, sLine, asFields)
                        bAddToArray = True
                    End If

                    If bAddToArray Then
                        ' Detection runs once per file, on its first data line, so the whole file
                        ' is read with that line's format.
                        If moAdvancedSettings.bAutoDetectDate And bAutoDetectDateDone = False Then
                            msDetectedDateFormat = DetectDateFormat(asFields)
                            bAutoDetectDateDone = True
                        End If

                        ' LoadDates already applies the time zone and bar-time shifts, so the
                        ' range tests below compare adjusted times.
                        If LoadDates(asFields, adDates) = False Then Return False

                        'if partial file then only load records which are between from date and to date
                        If moSettings.bPartialFile Then
                            'find sort order if not found yet
                            If nSortOrder = enuSortOrder.enuInvalid Then
                                'if download in multiple chunks then sort order could be different from chunk to chunk
                                'so keep track of last date and when no chunk has gap then set the sort order
                                If dTmp <> Nothing Then
                                    ' Compares each later line with the first line's date. The
                                    ' first date that differs fixes the order, for example a later
                                    ' day after an earlier one gives ascending; equal dates leave
                                    ' the order unknown.
                                    If adDates(0) > dTmp Then nSortOrder = enuSortOrder.enuAsc Else If adDates(0) < dTmp Then nSortOrder = enuSortOrder.enuDesc

                                Else
                                    ' Only the first kept line reaches this branch, since dTmp no
                                    ' longer holds the default date afterwards.
                                    dTmp = adDates(0)
                                End If
                            End If


                            ' With a known order, the first date beyond the far end of the range
                            ' ends the read, because no later line can fall inside it. For
                            ' example, ascending with the range ending in June stops at the first
                            ' July line. Dates short of the range are skipped, but reading
                            ' continues.
                            If nSortOrder <> enuSortOrder.enuInvalid Then
                                If nSortOrder = enuSortOrder.enuAsc Then
                                    If adDates(0) > moSettings.dToDate Then Exit While
                                    bAddToArray = adDates(0) >= moSettings.dFromDate
                                Else
                                    If adDates(0) < moSettings.dFromDate Then Exit While
                                    bAddToArray = adDates(0) <= moSettings.dToDate
                                End If
                            Else
                                ' Until the order is known, each line is kept when dFromDate <=
                                ' date <= dToDate.
                                bAddToArray = adDates(0) >= moSettings.dFromDate AndAlso Not (adDates(0) > moSettings.dToDate)
                            End If
                        Else
                            bAddToArray = True
                        End If

                        If bAddToArray Then
                            ' Capacity grows in steps of 100001 bars. Once 100000 bars have been
                            ' read, the final count is estimated a single time from how far
                            ' reading has got through the stream.
                            If nBarIndex >= atBarInfo.Length Then
                                If nEstimatedRecords = 0 AndAlso nBarIndex >= 100000 AndAlso oSR.BaseStream.Position <> 0 Then
                                    ' For example, 100001 bars read by byte 20,000,000 of
                                    ' 80,000,000 estimates 400,004 bars. The stream position runs
                                    ' ahead of the reader by its buffer, so the figure is
                                    ' approximate, and any surplus is trimmed after the loop.
                                    nEstimatedRecords = CInt(((nBarIndex * oSR.BaseStream.Length) / oSR.BaseStream.Position))
                                    ' The estimate is used only when it exceeds the usual step;
                                    ' otherwise the array grows by the step as before.
                                    If nEstimatedRecords > nBarIndex + 100000 Then
                                        ReDim Preserve atBarInfo(0 To nEstimatedRecords - 1)
                                    Else
                                        ReDim Preserve atBarInfo(0 To nBarIndex + 100000)
                                    End If
                                Else
                                    ReDim Preserve atBarInfo(0 To nBarIndex + 100000)
                                End If
                            End If

                            atBarInfo(nBarIndex).dDate = adDates(0)
                            ' Reads prices from row 1, the current line; a non-numeric price or
                            ' volume aborts the whole file.
                            If LoadDataIntoQuoteInfo(atBarInfo(nBarIndex).tQuote, asFields, 1) = False Then Return False
                            nBarIndex += 1
                        End If
                    End If
                End If

                sLine = oSR.ReadLine
                nLineCount += 1
                ' Every 10000 lines, progress is reported as a byte percentage and the message
                ' loop is pumped so the UI stays responsive on long files.
                If nLineCount Mod 10000 = 0 Then
                    Progress(CSng(oSR.BaseStream.Position / oSR.BaseStream.Length * 100))
                    Application.DoEvents()
                End If

            End While
        Finally
            ' Closes the reader on every exit, including the Return False paths inside the loop.
            oSR.Close()
        End Try

        ' Drops the unused tail left by the growth steps; when no bar was kept but capacity was
        ' allocated, this yields an empty array.
        If nBarIndex <> atBarInfo.Length Then ReDim Preserve atBarInfo(0 To nBarIndex - 1)

        Progress(100)

        Return True
    End Function

    ''' <summary>
    ''' Tries the file's first line as a header and then the configured default header, returning
    ''' False only when neither is a header line. Row 0 receives the names, and mnFieldCount comes
    ''' from whichever line was parsed last.
    ''' </summary>
    Private Function ParseHeader(ByVal sLine As String, ByRef asFields()() As String) As Boolean
        If ParserFirstLine(sLine, asFields, 0, moAdvancedSettings.sSeparator) = False Then
            If moAdvancedSettings.sFileHeader.Length = 0 OrElse ParserFirstLine(moAdvancedSettings.sFileHeader, asFields, 0, moAdvancedSettings.sSeparator) = False Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Converts a whole-file table into bars. With a header, row 0 holds names, so bar i comes from
    ''' row i + 1; without one, bar i comes from row i. adDates must hold one date per bar, as
    ''' LoadDates builds it from the same table.
    ''' </summary>
    Private Function LoadDataIntoBarInfo(ByRef atBarInfo() As TypeBarInfo, ByVal asFields()() As String, adDates() As Date) As Boolean
        Dim nBarIndex As Integer

        If mbHasHeader Then
            For nBarIndex = 0 To atBarInfo.Length - 1
                atBarInfo(nBarIndex).dDate = adDates(nBarIndex)
                If LoadDataIntoQuoteInfo(atBarInfo(nBarIndex).tQuote, asFields, nBarIndex + 1) = False Then Return False
            Next
        Else
            For nBarIndex = 0 To atBarInfo.Length - 1
                atBarInfo(nBarIndex).dDate = adDates(nBarIndex)
                If LoadDataIntoQuoteInfo(atBarInfo(nBarIndex).tQuote, asFields, nBarIndex) = False Then Return False
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds each price column by name when there is a header, otherwise uses fixed positions, and
    ''' reads row nFieldIndex. A column absent from the header gives -1, so GetDataValue sets it to
    ''' 0; a file without OpenInt loads with zero open interest.
    ''' </summary>
    Private Function LoadDataIntoQuoteInfo(ByRef tQuote As TypeQuoteInfo, ByVal asFields()() As String, nFieldIndex As Integer) As Boolean
        Dim nOpenIndex As Integer
        Dim nHighIndex As Integer
        Dim nLowIndex As Integer
        Dim nCloseIndex As Integer
        Dim nVolumeIndex As Integer
        Dim nOpenIntIndex As Integer

        If mbHasHeader Then
            nHighIndex = FindFieldIndex(asFields, msHeaderLong(2), msHeaderShort(2))
            nLowIndex = FindFieldIndex(asFields, msHeaderLong(3), msHeaderShort(3))
            nCloseIndex = FindFieldIndex(asFields, msHeaderLong(4), msHeaderShort(4))
            nOpenIndex = FindFieldIndex(asFields, msHeaderLong(5), msHeaderShort(5))
            nVolumeIndex = FindFieldIndex(asFields, msHeaderLong(6), msHeaderShort(6))
            nOpenIntIndex = FindFieldIndex(asFields, msHeaderLong(7), msHeaderShort(7))
        Else
            'no match fields, assume the order of fields is Date, Time, Open, High, Low, Close, Volume, OpenInt
            nOpenIndex = 2
            nHighIndex = 3
            nLowIndex = 4
            nCloseIndex = 5
            nVolumeIndex = 6
            nOpenIntIndex = 7
        End If

        Dim fOpen As Single
        Dim fHigh, fLow As Single
        Dim fClose As Single
        Dim fVolume As Single
        Dim fOpenInt As Single

        ' The order of these checks decides which message a bad line shows, and the first invalid
        ' field stops the rest.
        If GetDataValue(asFields, nHighIndex, nFieldIndex, fHigh, "High") = False Then Return False
        If GetDataValue(asFields, nLowIndex, nFieldIndex, fLow, "Low") = False Then Return False
        If GetDataValue(asFields, nCloseIndex, nFieldIndex, fClose, "Close") = False Then Return False
        If GetDataValue(asFields, nOpenIndex, nFieldIndex, fOpen, "Open") = False Then Return False
        If GetDataValue(asFields, nVolumeIndex, nFieldIndex, fVolume, "Volume") = False Then Return False
        If GetDataValue(asFields, nOpenIntIndex, nFieldIndex, fOpenInt, "OpenInt") = False Then Return False

        tQuote.SetQuote(fOpen, fHigh, fLow, fClose, fVolume, fOpenInt)

        Return True
    End Function

    ''' <summary>
    ''' Builds a date for every data row, from either separate Date and Time columns or one DateTime
    ''' column. It rejects a header that has neither, that lacks Time for intraday data, or that
    ''' mixes DateTime with Date or Time. Row 0 is skipped when it holds names. The dates are then
    ''' moved to the system time zone and, for bars stamped at close, to the bar open.
    ''' </summary>
    Private Function LoadDates(ByVal asFields()() As String, ByRef adDates() As Date) As Boolean
        Dim nDateIndex As Integer
        Dim nTimeIndex As Integer
        Dim nDateTimeIndex As Integer
        Dim bHasDateTime As Boolean

        If mbHasHeader Then
            nDateIndex = FindFieldIndex(asFields, msHeaderLong(0), msHeaderShort(0))
            nDateTimeIndex = FindFieldIndex(asFields, MsHeaderDTLong(0), msHeaderDTShort(0))
            If nDateIndex = -1 AndAlso nDateTimeIndex = -1 Then
                MsgBox(TL("The date field is missing"), MsgBoxStyle.Information, TL("Missing Field"))
                Return False
            End If

            nTimeIndex = FindFieldIndex(asFields, msHeaderLong(1), msHeaderShort(1))
            ' EOD files may omit Time, but intraday ones need Time or DateTime.
            If nTimeIndex = -1 AndAlso nDateTimeIndex = -1 AndAlso moSettings.nPeriod = enuPeriodicity.enuIntraday Then
                'Don't need time field in EOD
                MsgBox(TL("The time field is missing"), MsgBoxStyle.Information, TL("Missing Field"))
                Return False
            End If

            If nDateTimeIndex <> -1 Then
                If nDateIndex <> -1 OrElse nTimeIndex <> -1 Then
                    MsgBox(TL("Duplicated DateTime or Date/Time fields"), MsgBoxStyle.Information, TL("Duplicated Field"))
                    Return False
                End If
                bHasDateTime = True
            End If
        Else
            ' Without a header, the fixed layout puts Date in column 0 and Time in column 1.
            nDateIndex = 0
            nTimeIndex = 1
        End If


        Dim nBarIndex As Integer
        If bHasDateTime = False Then
            'determine the date and time fields
            If mbHasHeader Then
                ' Excludes the header row, so a two-row table gives one date, read from row 1.
                ReDim adDates(0 To asFields(0).Length - 2)
                For nBarIndex = 1 To adDates.Length
                    If AddDateToDate(adDates(nBarIndex - 1), asFields(nDateIndex)(nBarIndex)) = False Then Return False
                    ' For EOD with no Time column the date stays at midnight; if a Time column
                    ' exists, its time is still added.
                    If (moSettings.nPeriod = enuPeriodicity.enuEOD) AndAlso (nTimeIndex < 0) Then
                        'don't need time for EOD
                        'skip
                    Else
                        If AddTimeToDate(adDates(nBarIndex - 1), asFields(nTimeIndex)(nBarIndex)) = False Then Return False
                    End If
                Next
            Else
                ' Every row is data here, so the array is as long as a column.
                ReDim adDates(0 To asFields(0).Length - 1)
                For nBarIndex = 0 To adDates.Length - 1
                    If AddDateToDate(adDates(nBarIndex), asFields(nDateIndex)(nBarIndex)) = False Then Return False
                    If (moSettings.nPeriod = enuPeriodicity.enuEOD) AndAlso (nTimeIndex < 0) Then
                        'don't need time for EOD
                    Else
                        If AddTimeToDate(adDates(nBarIndex - 1), asFields(nTimeIndex)(nBarIndex)) = False Then Return False
                    End If
                Next
            End If
        Else
            If mbHasHeader Then
                ReDim adDates(0 To asFields(0).Length - 2)
                For nBarIndex = 1 To adDates.Length
                    If AddDTToDate(adDates(nBarIndex - 1), asFields(nDateTimeIndex)(nBarIndex)) = False Then Return False
                Next
            Else
                ReDim adDates(0 To asFields(0).Length - 1)
                For nBarIndex = 0 To adDates.Length - 1
                    If AddDTToDate(adDates(nBarIndex), asFields(nDateTimeIndex)(nBarIndex)) = False Then Return False
                Next
            End If
        End If

        ' Zone conversion runs first and the bar-time shift second, both changing adDates in
        ' place.
        AdjustTimeZone(adDates)
        AdjustBarTimeStamp(adDates)

        Return True
    End Function

    ''' <summary>
    ''' Converts every date to the system time zone. The source zone is the per-import setting, or
    ''' the advanced setting when that one is Unknown; without UI, LoadData sets it to US Eastern.
    ''' </summary>
    Private Sub AdjustTimeZone(ByRef adDates() As Date)
        Dim nSourceTZID As enuNSTimeZone
        Dim nDestTZID As enuNSTimeZone

        nDestTZID = moTradePeriodMgr.TimeZoneMgr.SystemTimeZone

        If moSettings.nTimeZoneID <> enuNSTimeZone.enuUnknown Then
            nSourceTZID = moSettings.nTimeZoneID
        Else
            nSourceTZID = moAdvancedSettings.nTimeZoneID
        End If

        'Adjust the date and time zone
        For nBarIndex As Integer = 0 To adDates.Length - 1
            adDates(nBarIndex) = moTradePeriodMgr.TimeZoneMgr.ConvertDate(adDates(nBarIndex), nSourceTZID, nDestTZID, True)
        Next
    End Sub

    ''' <summary>
    ''' For intraday data stamped at bar close, moves each stamp back by the compression in minutes
    ''' so it marks the open; a 5-minute bar stamped 10:05 becomes 10:00. EOD dates are left
    ''' unchanged.
    ''' </summary>
    Private Sub AdjustBarTimeStamp(ByRef adDates() As Date)
        If moSettings.nPeriod = enuPeriodicity.enuIntraday Then
            If moAdvancedSettings.bBarTimeAtOpen = False Then
                For nBar As Integer = 0 To adDates.Length - 1
                    adDates(nBar) = adDates(nBar).AddMinutes(-1 * moSettings.nCompression)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses a combined date and time value. Only Windows Format, configured or detected, is
    ''' accepted, read through IsDate and CDate in the current culture; any other format shows a
    ''' message and returns False.
    ''' </summary>
    Private Function AddDTToDate(ByRef dDate As Date, sDate As String) As Boolean
        Dim sFormat As String      'local variable to store the date format

        ' The detected format wins only while auto-detection is on and a format was actually
        ' detected.
        If moAdvancedSettings.bAutoDetectDate AndAlso msDetectedDateFormat.Length <> 0 Then
            sFormat = msDetectedDateFormat
        Else
            sFormat = moAdvancedSettings.sDateFormat
        End If

        If String.Compare(sFormat, "Windows Format", True) = 0 Then
            If IsDate(sDate) Then
                dDate = CDate(sDate)
            Else
                MsgBox(TL("The date field " & sDate & " doesn't follow the system format for dates"), MsgBoxStyle.Information, TL("Invalid Date Format"))
                Return False
            End If
        Else
            MsgBox(TL("The date field " & sDate & " is not a valid date format"), MsgBoxStyle.Information, TL("Invalid Date Format"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Parses the date part and leaves the time at midnight for AddTimeToDate. The format name
    ''' picks the route: Windows Format uses the current culture, and a digits-only value goes to
    ''' AddMilitaryDateToDate. Names starting with D or M parse with en-GB (day first) or en-US
    ''' (month first).
    ''' </summary>
    Private Function AddDateToDate(ByRef dDate As Date, sDate As String) As Boolean
        Dim sFormat As String      'local variable to store the date format

        If moAdvancedSettings.bAutoDetectDate AndAlso msDetectedDateFormat.Length <> 0 Then
            sFormat = msDetectedDateFormat
        Else
            sFormat = moAdvancedSettings.sDateFormat
        End If

        ' The comparison ignores case, so a setting of windows format also matches.
        If String.Compare(sFormat, "Windows Format", True) = 0 Then
            If IsDate(sDate) Then
                dDate = CDate(sDate)
            Else
                MsgBox(TL("The date field " & sDate & " doesn't follow the system format for dates"), MsgBoxStyle.Information, TL("Invalid Date Format"))
                Return False
            End If
        ElseIf IsNumeric(sDate) Then
            ' Digits-only values, such as eight-digit year-month-day values, are split by position
            ' instead of being parsed by a culture.
            If AddMilitaryDateToDate(dDate, sDate, sFormat) = False Then Return False
        ElseIf sFormat.ToUpper.StartsWith("D") Then
            'UK format dd/MM/yyyy
            If mEN_GB Is Nothing Then mEN_GB = New CultureInfo("en-GB")
            ' 05/01 is read as 5 January here, but as 1 May in the en-US branch below.
            If Date.TryParse(sDate, mEN_GB, DateTimeStyles.None, dDate) = False Then
                MsgBox(TL("The date field " & sDate & " is not a valid date format"), MsgBoxStyle.Information, TL("Invalid Date Format"))
                Return False
            End If
        ElseIf sFormat.ToUpper.StartsWith("M") Then
            'US format MM/dd/yyyy
            If mEN_US Is Nothing Then mEN_US = New CultureInfo("en-US")
            If Date.TryParse(sDate, mEN_US, DateTimeStyles.None, dDate) = False Then
                MsgBox(TL("The date field " & sDate & " is not a valid date format"), MsgBoxStyle.Information, TL("Invalid Date Format"))
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Splits a digits-only date by position according to the format name. Eight digits need
    ''' YYYYMMDD; six digits allow YYMMDD or DDMMYY; any other length is logged and rejected.
    ''' </summary>
    Private Function AddMilitaryDateToDate(ByRef dDate As Date, sDate As String, sFormat As String) As Boolean
        Dim nLen As Integer
        Dim nYear As Integer
        Dim nMonth As Integer
        Dim nDay As Integer

        nLen = sDate.Length
        If nLen = 8 Then
            If StrComp(sFormat, "YYYYMMDD", CompareMethod.Text) = 0 Then
                nYear = CInt(Mid(sDate, 1, 4))
                nMonth = CInt(Mid(sDate, 5, 2))
                nDay = CInt(Mid(sDate, 7, 2))
            Else
                MsgBox(TL("This date format " & sDate & " is not supported Or check your advanced settings of the date format"), MsgBoxStyle.Information, TL("Format Not Supported"))
                Return False
            End If
        ElseIf nLen = 6 Then
            Select Case sFormat.ToUpper
                Case "YYMMDD"
                    ' Two-digit years below 70 become 20xx and the rest 19xx, so 69 gives 2069 and
                    ' 70 gives 1970.
                    nYear = CInt(IIf(CInt(Mid(sDate, 1, 2)) < 70, 2000, 1900)) + CInt(Mid(sDate, 1, 2))
                    nMonth = CInt(Mid(sDate, 3, 2))
                    nDay = CInt(Mid(sDate, 5, 2))
                Case "DDMMYY"
                    nDay = CInt(Mid(sDate, 1, 2))
                    nMonth = CInt(Mid(sDate, 3, 2))
                    nYear = CInt(IIf(CInt(Mid(sDate, 5, 2)) < 70, 2000, 1900)) + CInt(Mid(sDate, 5, 2))
                Case Else
                    MsgBox(TL("This date format " & sDate & " is not supported Or check your advanced settings of the date format"), MsgBoxStyle.Information, TL("Format Not Supported"))
                    Return False
            End Select
        Else
            modOTError.Log("Date format length = {0} is not correct", nLen)
            Return False
        End If

        ' The Date constructor throws on an impossible month or day, such as month 13, instead of
        ' returning False.
        dDate = New Date(nYear, nMonth, nDay)

        Return True
    End Function

    ''' <summary>
    ''' Adds hours and minutes to a date that holds midnight. Values with a colon are parsed as
    ''' times, and their seconds are dropped. Digits-only values are split by length: 5 is 00:05,
    ''' 930 is 09:30 and 1545 is 15:45, while longer ones use their first four digits, so 093015 is
    ''' 09:30.
    ''' </summary>
    Private Function AddTimeToDate(ByRef dDate As Date, sTime As String) As Boolean
        Dim nHour As Integer
        Dim nMinute As Integer

        sTime = sTime.Trim
        If sTime.IndexOf(":"c) <> -1 Then
            'no days in intraday only support time format hh:NN:ss
            If IsDate(sTime) = False Then
                MsgBox(TL("The time field " & sTime & " is not a time format Or your default format is not valid, you need to provide the field header"), MsgBoxStyle.Information, TL("Invalid Format"))
                Return False
            End If
            nHour = CDate(sTime).Hour
            nMinute = CDate(sTime).Minute
        ElseIf IsNumeric(sTime) = False AndAlso IsMilitaryTime(sTime) = False Then
            MsgBox(TL("The time field " & sTime & " is not a time format Or your default format is not valid, you need to provide the field header"), MsgBoxStyle.Information, TL("Invalid Format"))
            Return False
        Else
            If sTime.Length <= 2 Then
                nHour = 0
                nMinute = CInt(sTime)
            ElseIf sTime.Length = 3 Then
                nHour = CInt(Mid(sTime, 1, 1))
                nMinute = CInt(Mid(sTime, 2, 2))
            Else
                nHour = CInt(Mid(sTime, 1, 2))
                nMinute = CInt(Mid(sTime, 3, 2))
            End If

            ' The limits include 24 and 60; AddHours and AddMinutes carry such values forward, so
            ' 2400 becomes midnight of the next day.
            If nHour > 24 OrElse nHour < 0 OrElse nMinute < 0 OrElse nMinute > 60 Then
                MsgBox(TL("The time field " & sTime & " is not a time format Or your default format is not valid, you need to provide the field header"), MsgBoxStyle.Information, TL("Invalid Format"))
                Return False
            End If
        End If

        dDate = dDate.AddHours(nHour)
        dDate = dDate.AddMinutes(nMinute)

        Return True
    End Function

    ''' <summary>
    ''' True for one to four digits and nothing else, such as 930 or 0005; signs, spaces and
    ''' separators fail.
    ''' </summary>
    Private Function IsMilitaryTime(ByVal sField As String) As Boolean
        If sField.Length < 1 OrElse sField.Length > 4 Then
            Return False
        Else
            For nIndex As Integer = 0 To sField.Length - 1
                If Char.IsDigit(sField.Chars(nIndex)) = False Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the first column whose row-0 name matches the long or the short name, ignoring case.
    ''' Returns -1 when none matches or when the table has no header row.
    ''' </summary>
    Private Function FindFieldIndex(ByVal asFields()() As String, ByVal sField1 As String, ByVal sField2 As String) As Integer
        If mbHasHeader = False Then Return -1

        For nIndex As Integer = 0 To asFields.Length - 1
            If StrComp(asFields(nIndex)(0), sField1, CompareMethod.Text) = 0 Then
                Return nIndex
            Else
                If StrComp(asFields(nIndex)(0), sField2, CompareMethod.Text) = 0 Then Return nIndex
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Reads one cell as Single. A column index of -1 means the field is absent and gives 0 with
    ''' success. A cell that is not numeric, an empty one included, shows a message and fails. CSng
    ''' follows the current culture's decimal mark.
    ''' </summary>
    Private Function GetDataValue(ByVal asFields()() As String, ByVal nIndex1 As Integer, _
                                  ByVal nIndex2 As Integer, ByRef fValue As Single, _
                                  ByVal sFieldName As String) As Boolean
        If nIndex1 = -1 Then
            fValue = 0
            Return True
        End If

        If IsNumeric(asFields(nIndex1)(nIndex2)) Then
            fValue = CSng(asFields(nIndex1)(nIndex2))
            Return True
        Else
            fValue = 0
            MsgBox(TL("Invalid " & sFieldName & " field value"), MsgBoxStyle.Information, TL("Invalid Value"))
            Return False
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive membership test with both sides trimmed, so ' date ' matches Date; a null
    ''' array gives False.
    ''' </summary>
    Public Shared Function IsElementInArray(ByVal sName As String, ByVal asString() As String) As Boolean
        If asString Is Nothing Then Return False

        For nString As Integer = 0 To asString.Length - 1
            If StrComp(asString(nString).Trim, sName.Trim, CompareMethod.Text) = 0 Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' Returns the symbol identity from the current settings. The country is stored as a code, a
    ''' hyphen and a name, and only the trimmed code before the first hyphen is returned, so ENG -
    ''' England gives ENG. A country with no hyphen makes Substring throw.
    ''' </summary>
    Public Sub GetSymbolInfo(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType, ByRef nPeriod As enuPeriodicity, _
                             ByRef nCompression As Short)
        'Country ("ENG - England")
        sSymbol = moSettings.sSymbol
        sCountry = moSettings.sCountry.Substring(0, moSettings.sCountry.IndexOf("-"c)).Trim
        sExchange = moSettings.sExchange
        nSymbolType = moSettings.nSymType
        nPeriod = moSettings.nPeriod
        nCompression = moSettings.nCompression
    End Sub

    ''' <summary>
    ''' Whole-file counterpart of ParseFile's loop. Given all lines, it puts the column names into
    ''' row 0 of asFields and each later line into its own row, so asFields needs one row per line.
    ''' A blank first line is skipped before the header is looked for.
    ''' </summary>
    Private Function ParseField(asLines() As String, ByRef asFields()() As String) As Boolean
        Dim sLine As String
        Dim nIndex1 As Integer
        Dim nIndex2 As Integer
        Dim nIndex3 As Integer

        If asLines(0).Trim.Length = 0 Then
            'skip first line
            nIndex2 = 1
        Else
            nIndex2 = 0
        End If

        'first line is special, could be the default fields or the file column header or actual data (if user didn't check the file has header)
        sLine = asLines(nIndex2)
        If ParserFirstLine(sLine, asFields, nIndex1, moAdvancedSettings.sSeparator) = False Then
            If moAdvancedSettings.sFileHeader.Length = 0 OrElse ParserFirstLine(moAdvancedSettings.sFileHeader, asFields, nIndex1, moAdvancedSettings.sSeparator) = False Then
                MsgBox(TL("Invalid default format, please make sure you set the file header properly"), MsgBoxStyle.Information, TL("Invalid File Format"))
                Return False
            End If
        End If
        'skip header
        nIndex1 += 1
        nIndex2 += 1
        For nIndex3 = nIndex2 To asLines.Length - 1
            sLine = asLines(nIndex3)
            ReadFields(nIndex1, moAdvancedSettings.sSeparator, sLine, asFields)
            nIndex1 += 1
        Next

        Return True
    End Function

    ''' <summary>
    ''' Counts the line's columns into mnFieldCount, the count every later ReadFields call relies
    ''' on. Returns True only when the line is a header; then mbHasHeader is set and the names go
    ''' into row nIndex. A line with more columns than the table has slots also clears
    ''' mbAllValidFields, forcing later lines through the valid-column filter.
    ''' </summary>
    Private Function ParserFirstLine(ByVal sLine As String, ByRef asFields()() As String, _
                               ByVal nIndex As Integer, ByVal sSeparator As String) As Boolean

        mnFieldCount = sLine.Trim.Split(sSeparator.ToCharArray).Length
        'assume enough fields in array, if not we found there's fields missing params as invalid and ignore field
        If mnFieldCount > asFields.Length Then
            mbAllValidFields = False
            If IsFieldsHeader(sLine, sSeparator) Then
                mbHasHeader = True
                'first line is header, so put it in asFields(1)
                ParseHeader(sLine, asFields, nIndex, sSeparator)
                Return True
            Else
                Return False
            End If
        Else
            If IsFieldsHeader(sLine, sSeparator) Then
                mbHasHeader = True
                'first line is header, so put it in asFields(1)
                ParseHeader(sLine, asFields, nIndex, sSeparator)
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Treats a line as a header when it starts with a letter, a quote or the separator, and every
    ''' non-empty field starts with a letter or a quote. Date,Time,Close passes and
    ''' 20230105,0930,1.2 fails; empty fields, as in Date,,Close, are allowed.
    ''' </summary>
    Private Function IsFieldsHeader(ByVal sLine As String, ByVal sSeparator As String) As Boolean
        Dim asFields() As String
        Dim sField As String
        Dim nIndex As Integer

        sField = sLine.Trim

        If sField.Length = 0 Then Return False

        If sField.Chars(0) <> sSeparator AndAlso _
          sField.Chars(0) <> """" AndAlso _
          Char.IsLetter(sField.Chars(0)) = False Then Return False

        asFields = sLine.Split(sSeparator.ToCharArray)
        For nIndex = 0 To asFields.Length - 1
            sField = asFields(nIndex).Trim
            If sField.Length > 0 Then
                'allow all character that are letter or quotes "
                If sField.Chars(0) <> """" AndAlso Char.IsLetter(sField.Chars(0)) = False Then Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns False as soon as any field starts with a letter, as in 1.5,abc; otherwise True.
    ''' </summary>
    Private Function AreAllNumericFields(ByVal sLine As String, ByVal sSeparator As String) As Boolean
        Dim sFields() As String

        sFields = sLine.Split(sSeparator.ToCharArray)

        For nIndex As Integer = 0 To sFields.Length - 1
            If Char.IsLetter(CType(sFields(nIndex).Chars(0), Char)) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Records the usable header columns, then reads the names into row nIndex through ReadFields.
    ''' Names and later values are therefore packed the same way, and FindFieldIndex lines up with
    ''' the data columns. Unknown columns are dropped, never rejected, so the result is True.
    ''' </summary>
    Private Function ParseHeader(ByVal sLine As String, ByRef asFields()() As String, _
                                       ByVal nIndex As Integer, ByVal sSeparator As String) As Boolean
        SaveValidFields(sSeparator, sLine)
        If moValidField.Count < mnFieldCount Then
            ' user configure more fields in preference but never seen before
            mbAllValidFields = False
        End If
        ReadFields(nIndex, sSeparator, sLine, asFields)
        Return True 'Drop invalid field
    End Function

    ''' <summary>
    ''' Splits the header into mnFieldCount names. For each recognised name whose field is not yet
    ''' taken, it keeps the position in moValidField. Date,Time,Foo,Close,C keeps 0, 1 and 3, since
    ''' Foo is unknown and C repeats Close.
    ''' </summary>
    Private Sub SaveValidFields(ByVal sSeparator As String, ByVal sLine As String)
        ' One slot per column, because only row 0 is used for the names.
        Dim asTmpFields(mnFieldCount - 1)() As String
        Dim nIndex As Integer
        Dim nFieldId As enuFieldId
        Dim alreadyExists As ArrayList = New ArrayList

        For nIndex = 0 To mnFieldCount - 1
            asTmpFields(nIndex) = New String(0) {}
        Next

        ReadAllFields(0, sSeparator, sLine, asTmpFields)
        ' Each file's header keeps its own columns, not those of the file parsed before it.
        moValidField.Clear()

        For nIndex = 0 To mnFieldCount - 1
            If IsValidField(asTmpFields(nIndex)(0)) Then
                nFieldId = FieldStringToId(asTmpFields(nIndex)(0))
                If (nFieldId <> enuFieldId.enuInvalid) AndAlso alreadyExists.Contains(nFieldId) = False Then
                    moValidField.Add(nIndex)
                    alreadyExists.Add(nFieldId)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Accepts any long or short name from either the separate or the combined date layout.
    ''' </summary>
    Private Function IsValidField(ByVal sField As String) As Boolean
        If IsElementInArray(sField, MsHeaderDTLong) Then Return True
        If IsElementInArray(sField, msHeaderLong) Then Return True
        If IsElementInArray(sField, msHeaderDTShort) Then Return True
        If IsElementInArray(sField, msHeaderShort) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' Maps long and short names to one id, so Close and C count as the same field when
    ''' SaveValidFields screens out repeats.
    ''' </summary>
    Private Function FieldStringToId(ByVal sField As String) As enuFieldId
        Select Case sField.Trim.ToUpper
            Case "DATE", "D"
                Return (enuFieldId.enuDate)
            Case "TIME", "T"
                Return (enuFieldId.enuTime)
            Case "DATETIME", "DT"
                Return (enuFieldId.enuDateTime)
            Case "OPEN", "O"
                Return (enuFieldId.enuOpen)
            Case "HIGH", "H"
                Return (enuFieldId.enuHigh)
            Case "LOW", "L"
                Return (enuFieldId.enuLow)
            Case "CLOSE", "C"
                Return (enuFieldId.enuClose)
            Case "VOLUME", "V"
                Return (enuFieldId.enuVolume)
            Case "OPENINT", "OI"
                Return (enuFieldId.enuOpenInterest)
            Case Else
                Return (enuFieldId.enuInvalid)
        End Select
    End Function

    ''' <summary>
    ''' Chooses how a line fills row nIndex: every column in order when the header is fully usable,
    ''' otherwise only the moValidField columns. With no usable column at all, the row keeps
    ''' whatever it held before.
    ''' </summary>
    Private Sub ReadFields(ByVal nIndex As Integer, ByVal sSeparator As String, ByVal sLine As String, _
                                 ByRef asFields()() As String)
        If mbAllValidFields = False Then
            If moValidField.Count > 0 Then
                ReadValidFields(nIndex, sSeparator, sLine, asFields)
            Else
                'Nothing to do
            End If
        Else
            ReadAllFields(nIndex, sSeparator, sLine, asFields)
        End If
    End Sub

    ''' <summary>
    ''' Takes mnFieldCount fields from the front of a local copy of the line, so column k gets the
    ''' k-th field. Each GetNextField call consumes one field, and the table must have at least
    ''' mnFieldCount columns.
    ''' </summary>
    Private Sub ReadAllFields(ByVal nIndex As Integer, ByVal sSeparator As String, ByVal sLine As String, ByRef asFields()() As String)
        Dim nIndex1 As Integer
        Dim nIndex2 As Integer

        For nIndex1 = 0 To mnFieldCount - 1
            nIndex2 = GetSeparatorPosition(sLine, sSeparator)
            asFields(nIndex1)(nIndex) = GetNextField(sLine, nIndex2, sSeparator)
        Next
    End Sub

    ''' <summary>
    ''' Walks all mnFieldCount fields but stores only those at positions in moValidField, packed to
    ''' the left; with valid positions 0, 1 and 3, the fourth field lands in column 2.
    ''' </summary>
    Private Sub ReadValidFields(ByVal nIndex As Integer, ByVal sSeparator As String, ByVal sLine As String, ByRef asFields()() As String)
        Dim nIndex1 As Integer
        Dim nIndex2 As Integer
        Dim nIndex3 As Integer
        Dim sField As String

        For nIndex1 = 0 To mnFieldCount - 1
            nIndex2 = GetSeparatorPosition(sLine, sSeparator)
            sField = GetNextField(sLine, nIndex2, sSeparator)

            If moValidField.Contains(nIndex1) Then
                asFields(nIndex3)(nIndex) = sField
                nIndex3 += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads every non-blank line, trimmed, into an array grown in steps of 5001 and cut to size at
    ''' the end. Lines starting with a control character are dropped like blank ones.
    ''' </summary>
    Private Function ReadFile(ByVal sFileName As String) As String()
        Dim asLines(-1) As String
        Dim oSR As StreamReader
        Dim sLine As String
        Dim nIndex As Integer

        oSR = New StreamReader(sFileName)
        Try
            sLine = oSR.ReadLine()
            While sLine IsNot Nothing
                sLine = sLine.Trim
                If sLine.Length > 0 AndAlso Char.IsControl(sLine, 0) = False Then
                    If nIndex >= asLines.Length Then ReDim Preserve asLines(0 To nIndex + 5000)
                    asLines(nIndex) = sLine
                    nIndex += 1
                End If
                sLine = oSR.ReadLine
            End While

            If nIndex <> asLines.Length Then ReDim Preserve asLines(0 To nIndex - 1)
        Finally
            oSR.Close()
        End Try

        Return asLines
    End Function

    ''' <summary>
    ''' Finds where the current field ends. If a quoted section starts before the first separator,
    ''' the separator after its closing quote is used, so "1,234",5 ends the first field at index 7,
    ''' not 2. Returns -1 when no separator follows.
    ''' </summary>
    Private Function GetSeparatorPosition(ByVal sLine As String, ByVal sSeparator As String) As Integer
        Dim nIndex1 As Integer
        Dim nIndex2 As Integer
        Dim nIndex3 As Integer

        nIndex1 = sLine.IndexOf("""")
        nIndex2 = sLine.IndexOf("""", nIndex1 + 1)
        nIndex3 = sLine.IndexOf(sSeparator)
        If nIndex1 <> -1 And nIndex2 <> -1 And nIndex1 < nIndex3 Then
            Return (sLine.IndexOf(sSeparator, nIndex2 + 1))
        Else
            Return nIndex3
        End If
    End Function

    ''' <summary>
    ''' Returns the field ending at nDelimiter and removes it and its separator from sLine, so the
    ''' next call sees the following field. Position 0 gives an empty field and -1 gives the rest of
    ''' the line. Unless the separator is a tab, spaces and tabs are trimmed from the field and from
    ''' the start of the rest of the line. One pair of enclosing quotes is stripped, so a quoted ABC
    ''' padded with spaces gives ABC.
    ''' </summary>
    Private Function GetNextField(ByRef sLine As String, ByVal nDelimiter As Integer, ByVal sDelimiter As String) As String
        Dim sTmp As String

        If nDelimiter = 0 Then
            sTmp = ""
        ElseIf nDelimiter = -1 Then
            sTmp = sLine
        Else
            sTmp = sLine.Substring(0, nDelimiter)
        End If

        ' An empty field still has its separator removed below; only an empty rest of line returns
        ' here.
        If sTmp.Length = 0 AndAlso nDelimiter = -1 Then Return sTmp

        If sDelimiter <> vbTab Then
            sTmp = sTmp.TrimStart(" ".ToCharArray)
            sTmp = sTmp.TrimStart(vbTab.ToCharArray)
            sTmp = sTmp.TrimEnd(" ".ToCharArray)
            sTmp = sTmp.TrimEnd(vbTab.ToCharArray)
        End If

        If sTmp.IndexOf("""") = 0 AndAlso sTmp.LastIndexOf("""") = sTmp.Length - 1 Then
            sTmp = sTmp.Substring(1, sTmp.Length - 2)
        End If

        sLine = sLine.Remove(0, nDelimiter + 1)
        If sDelimiter <> vbTab Then
            sLine = sLine.TrimStart(" ".ToCharArray)
            sLine = sLine.TrimStart(vbTab.ToCharArray)
        End If

        Return sTmp
    End Function

    ''' <summary>
    ''' Offers no alternative format.
    ''' </summary>
    Public Function GetOtherFormat(ByVal sFormatName As String) As CallaRo.ICyleZa Implements CallaRo.ICyleZa.GetOtherFormat
        Return Nothing
    End Function

    Public Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sPath As String, ByVal nProfileMode As CallaRo.enuProfileMode, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements CallaRo.ICyleZa.DeleteSymbol
    End Sub

    Private Sub DeleteAllData(ByVal nProfileMode As CallaRo.enuProfileMode) Implements CallaRo.ICyleZa.DeleteAllData
    End Sub

    ''' <summary>
    ''' Tells the host that symbols come from a folder; GetSymbols lists that folder's .csv files.
    ''' </summary>
    Public ReadOnly Property DirectoryBased As Boolean Implements CallaRo.ICyleZa.DirectoryBased
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Ignores its arguments and returns the file path from the current settings.
    ''' </summary>
    Public ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short) As String Implements CallaRo.ICyleZa.FullPath
        Get
            Return moSettings.sFileFullName
        End Get
    End Property

    Public Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String) Implements CallaRo.ICyleZa.GetCountries
    End Sub

    Public Sub GetLists(ByVal nSymbolType As CallaRo.enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements CallaRo.ICyleZa.GetLists

    End Sub

    Public Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As CallaRo.TypeSymbolInfo) As Boolean Implements CallaRo.ICyleZa.GetSymbolInfo

    End Function

    ''' <summary>
    ''' Lists each .csv file in the sList folder as a symbol named after the file without its
    ''' extension, in one string column captioned Symbol. A missing folder leaves zero symbols and
    ''' the other outputs untouched.
    ''' </summary>
    Public Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, _
                          ByRef anType() As CallaRo.enuFieldType, ByRef avInfo(,) As Object) Implements CallaRo.ICyleZa.GetSymbols
        Dim afi() As FileInfo
        Dim nIndex As Integer
        Dim oDI As DirectoryInfo

        lNumSymbols = 0

        oDI = New DirectoryInfo(sList)
        If oDI.Exists = False Then Exit Sub

        nNumFields = 1

        ReDim asCaption(nNumFields - 1)
        ReDim anType(nNumFields - 1)

        asCaption(0) = "Symbol"
        anType(0) = enuFieldType.enuString

        afi = oDI.GetFiles("*.csv")
        lNumSymbols = afi.Length
        ReDim avInfo(lNumSymbols - 1, nNumFields - 1)

        For nIndex = 0 To afi.Length - 1
            avInfo(nIndex, 0) = Path.GetFileNameWithoutExtension(afi(nIndex).FullName)
        Next

    End Sub

    Public Sub Initialize1() Implements CallaRo.ICyleZa.Initialize
    End Sub

    ''' <summary>
    ''' Reports installed for every symbol type.
    ''' </summary>
    Public ReadOnly Property IsInstalled(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean Implements CallaRo.ICyleZa.IsInstalled
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Entry point for loading bars. It initialises silently if needed; without UI, it replaces the
    ''' settings with the call's symbol, period, compression and path, read as one whole file in US
    ''' Eastern time. The bars are parsed, sorted, reduced to one per date, optionally written to a
    ''' combined CSV and copied into the output arrays. Returns the bar count, or 0 when parsing
    ''' fails.
    ''' </summary>
    Public Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sPath As String, ByVal nProfileMode As CallaRo.enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date, ByRef dStartDateRequested As Date) As Integer Implements CallaRo.ICyleZa.LoadData
        Dim atBars() As TypeBarInfo

        If mbInitialized = False Then Initialize(goTradePeriodMgr, Nothing, False)

        If mbUserInterface = False Then
            moSettings.bPartialFile = False
            moSettings.bSingleFile = True
            moSettings.sSymbol = sSymbol
            moSettings.sCountry = sCountry
            moSettings.sExchange = sExchange
            moSettings.nSymType = nSymbolType
            moSettings.nPeriod = nPeriodicity
            moSettings.nCompression = nCompression
            moSettings.sFileFullName = sPath
            moSettings.nTimeZoneID = enuNSTimeZone.enuUSEastern
        End If

        If moSettings.bSingleFile Then
            StatusMessage(TL("Parsing %1 file...", Path.GetFileName(moSettings.sFileFullName)))
            If ParseFile(moSettings.sFileFullName, atBars) = False Then
                Return 0
            End If
        Else
            If ParseMultipleFile(atBars) = False Then
                Return 0
            End If
        End If

        If atBars Is Nothing Then Return 0

        StatusMessage(TL("Sorting the data and eliminating duplicates..."))
        ' Sorting uses TypeBarInfo's own comparison, and RemoveDuplicateDates depends on equal
        ' dates ending up next to each other.
        Array.Sort(Of TypeBarInfo)(atBars)
        RemoveDuplicateDates(atBars)

        If moSettings.bCombineFiles Then
            StatusMessage(TL("Exporting data to CSV format..."))
            ExportToCSV(moSettings.sSymbol, moSettings.nPeriod, moSettings.nCompression, atBars)
        End If

        PelviLix.modUtility.ConvertBarsInfoToArrays(atBars, atBars.Length, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

        ' Forces a collection before returning, after the large bar arrays have been copied into
        ' the outputs.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        StatusMessage(TL("Done."))
        Return atBars.Length
    End Function

    ''' <summary>
    ''' Tells the host the store is read-only.
    ''' </summary>
    Public ReadOnly Property [ReadOnly] As Boolean Implements CallaRo.ICyleZa.ReadOnly
        Get
            Return True
        End Get
    End Property

    Public Sub Refresh(ByVal nSymbolType As CallaRo.enuSymbolType) Implements CallaRo.ICyleZa.Refresh
    End Sub

    ''' <summary>
    ''' Writes the bars to a file in sPath named from the symbol, replacing any file of that name,
    ''' with lNumRec rows. Each row has the date only, in short date format, plus open, high, low,
    ''' close and volume, all quoted; times and open interest are not written.
    ''' </summary>
    Public Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As CallaRo.enuProfileMode, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsToSave As Integer, ByVal dStartDateRequested As Date) As Integer Implements CallaRo.ICyleZa.SaveData
        Dim sLine As String
        Dim oSW As StreamWriter

        oSW = New StreamWriter(sPath & "\" & MakeValidUniqueFileName(sSymbol) & ".CSV", False)

        Try
            oSW.WriteLine("DATE,OPEN,HIGH,LOW,CLOSE,VOLUME")
            For nIndex As Integer = 0 To lNumRec - 1
                sLine = String.Format("""{0}"",""{1}"",""{2}"",""{3}"",""{4}"",""{5}""", _
                                      adDate(nIndex).Date.ToShortDateString, _
                                      CDec(afOpen(nIndex)), CDec(afHigh(nIndex)), CDec(afLow(nIndex)), CDec(afClose(nIndex)), CDec(afVolume(nIndex)))
                oSW.WriteLine(sLine)
            Next
        Finally
            If oSW IsNot Nothing Then oSW.Dispose()
        End Try

    End Function

    Public Sub Terminate() Implements CallaRo.ICyleZa.Terminate
    End Sub

    Public Function ValidPath(ByVal sPath As String) As Boolean Implements CallaRo.ICyleZa.ValidPath
    End Function

    Public ReadOnly Property VendorName As String Implements CallaRo.ICyleZa.VendorName
        Get
            Return "CSV File"
        End Get
    End Property

    ''' <summary>
    ''' Symbols are used as given, with no vendor mapping.
    ''' </summary>
    Public Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.ICyleZa.VendorSymbol
        Return sOTSymbol
    End Function
#End Region

#Region "Implementation details"

    ''' <summary>
    ''' Compacts a date-sorted array so each date appears once, keeping the last bar of each run of
    ''' equal dates. Bars A 09:00, B 09:00, C 09:05 become B, C, and an empty array stays empty.
    ''' </summary>
    Private Sub RemoveDuplicateDates(ByRef atBars() As TypeBarInfo)
        Dim nIndex As Integer
        Dim nNewIndex As Integer
        Dim atNewBars() As TypeBarInfo

        GC.Collect()
        GC.WaitForPendingFinalizers()

        ReDim atNewBars(0 To atBars.Length - 1)
        For nIndex = 0 To atBars.Length - 1
            If nIndex > 0 AndAlso atBars(nIndex - 1).dDate.CompareTo(atBars(nIndex).dDate) = 0 Then
                ' Overwrites the slot of the previous equal date instead of advancing.
                atNewBars(nNewIndex - 1) = atBars(nIndex)
            Else
                atNewBars(nNewIndex) = atBars(nIndex)
                nNewIndex += 1
            End If
        Next

        If atNewBars.Length <> nNewIndex Then ReDim Preserve atNewBars(0 To nNewIndex - 1)
        atBars = atNewBars
    End Sub

    ''' <summary>
    ''' Writes the merged bars to ImportData as SYMBOL (period description).CSV, replacing an
    ''' earlier export of that name. Dates and prices use the current culture's ToString formats,
    ''' and open interest is left out.
    ''' </summary>
    Private Sub ExportToCSV(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal atBars() As CallaRo.TypeBarInfo)
        Dim nIndex As Integer
        Dim sFileName As String
        Dim sLine As String
        Dim oPeriod As CPeriod

        oPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)

        sFileName = UserAppPath & "\ImportData\" & sSymbol.ToUpper & " (" & oPeriod.Description & ")" & ".CSV"
        If File.Exists(sFileName) Then File.Delete(sFileName)

        Dim oSW As StreamWriter
        oSW = File.CreateText(sFileName)

        Try
            sLine = "DATETIME" & "," & "OPEN" & "," & "HIGH" & "," & "LOW" & "," & "CLOSE" & "," & "VOLUME"
            oSW.WriteLine(sLine)
            For nIndex = 0 To atBars.Length - 1
                sLine = String.Format("{0},{1},{2},{3},{4},{5}", atBars(nIndex).dDate.ToString, atBars(nIndex).tQuote.fOpen.ToString, _
                                      atBars(nIndex).tQuote.fHigh.ToString, atBars(nIndex).tQuote.fLow.ToString, _
                                      atBars(nIndex).tQuote.fClose.ToString, atBars(nIndex).tQuote.fVolume.ToString)
                oSW.WriteLine(sLine)
            Next

        Finally
            oSW.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Status text, like progress below, goes to the global process display only when one exists;
    ''' otherwise it is dropped.
    ''' </summary>
    Private Sub StatusMessage(ByVal sMessage As String)
        If goProcess IsNot Nothing Then goProcess.ProcessMajor = sMessage
    End Sub

    Private Sub Progress(ByVal fProgress As Single)
        If goProcess IsNot Nothing Then goProcess.ProcessPercent = fProgress
    End Sub

    'Date format could be 
    '- Windows Format
    '- YYYYMMDD
    '- YYMMDD if first 2 digit < 70 then add 2000 else if >= 70 add 1900
    Private Function DetectDateFormat(ByVal asFields()() As String) As String
        Dim nIndex As Integer
        Dim nDateIndex As Integer
        Dim sDateFormat As String
        Dim sPreviousDateFormat As String

        ' Classifies each data row of the Date column. A value containing the culture's date
        ' separator after its first character is Windows Format; six digits give YYMMDD and eight
        ' give YYYYMMDD, and other values keep the earlier result. A later row's result replaces
        ' an earlier one's. DDMMYY is never produced. No Date column, as in a DateTime layout,
        ' gives an empty string, so the configured format is used.
        nDateIndex = FindFieldIndex(asFields, msHeaderLong(0), msHeaderShort(0))
        If nDateIndex = -1 Then Return ""

        Dim sSeparator As String
        ' Uses the current culture's separator, so on a culture using '.' a slash-separated value
        ' is not classed as Windows Format.
        sSeparator = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator

        sDateFormat = ""
        sPreviousDateFormat = ""
        For nIndex = 1 To asFields(nDateIndex).Length - 1
            If asFields(nDateIndex)(nIndex).IndexOf(sSeparator) > 0 Then
                sDateFormat = "Windows Format"
            ElseIf IsNumeric(asFields(nDateIndex)(nIndex)) Then
                If asFields(nDateIndex)(nIndex).Length = 6 Then
                    sDateFormat = "YYMMDD"
                ElseIf asFields(nDateIndex)(nIndex).Length = 8 Then
                    sDateFormat = "YYYYMMDD"
                End If
            End If

            If sPreviousDateFormat.Length > 0 AndAlso sPreviousDateFormat.CompareTo(sDateFormat) <> 0 Then
                sDateFormat = ""
                Exit For
            End If
            sPreviousDateFormat = ""

        Next

        Return sDateFormat
    End Function

#End Region
End Class
