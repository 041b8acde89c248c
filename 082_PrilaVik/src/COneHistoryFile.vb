Imports CallaRo
Imports PelviLix
Imports PelviLix.modDBUtils
Imports PelviLix.modUtilityMain

Public Class COneHistoryFile
    Implements System.IDisposable

#Region "TypeDefs"

    'History Files Version Control
    ' 1 - Account Pro and OmniScan History Format
    ' 2 - Storage Optimization for History files and Updates
    ' 3 - Cache Iterator and OmniScan Cache File
    ' 4 - OmniScan Bug fixes with Cache updates and Symbol Renames
    ' 5 - Cache Repair for Symbols Renames, DB Updates and Corporate Actions bugs
    Public Structure TypeOneFileHeader
        Public nVersion As Short
        Public nMaxNumBars As Integer
        Public nNumSymbols As Integer
        Public dEndDate As Date
        Public nCorrupted As enuCorruptedData

        Public Sub New(ByVal nVersion As Short, ByVal nMaxNumBars As Integer)
            Me.nVersion = nVersion
            Me.nMaxNumBars = nMaxNumBars

        End Sub

        ''' <summary>
        ''' Field order and sizes must match ToBinary. The date is stored as an OLE Automation
        ''' double.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
            nVersion = oBin.ReadInt16
            nMaxNumBars = oBin.ReadInt32
            nNumSymbols = oBin.ReadInt32
            dEndDate = Date.FromOADate(oBin.ReadDouble)
            nCorrupted = CType(oBin.ReadInt32, enuCorruptedData)

        End Sub

        Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
            oBin.Write(nVersion)
            oBin.Write(nMaxNumBars)
            oBin.Write(nNumSymbols)
            oBin.Write(dEndDate.ToOADate)
            oBin.Write(CInt(nCorrupted))

        End Sub

        Public Shared Function Size() As Integer
            Dim tM As New TypeOneFileHeader
            ' One Short, three Integers (max bars, symbol count, corrupted flag) and an 8-byte
            ' Date: 2 + 12 + 8 = 22 bytes, the same amount FromBinary and ToBinary move. Symbol
            ' records start at this offset.
            Return 1 * Len(tM.nVersion) + 3 * Len(tM.nMaxNumBars) + 1 * Len(tM.dEndDate)

        End Function

    End Structure

#End Region

#Region "Constants"

    'File Version Constants
    Private Const ONEFILE_VERSION_1 As Short = 1
    Private Const ONEFILE_VERSION_2 As Short = 2
    Private Const ONEFILE_VERSION_3 As Short = 3
    Private Const ONEFILE_VERSION_4 As Short = 4
    Private Const ONEFILE_VERSION_5 As Short = 5

    'One file must be arrange by Symbol Type, Country and Symbol, Example: Stocks, US, MSFT
    '   @LPTIM.osd
    '       Version     : 2 bytes (short)
    '       Max Num Bars: 4 bytes (Integer)
    '       Num Symbols : 4 bytes (Integer)
    '       End Date    : 8 bytes (Double)
    '       Symbol Header with address of data
    '           US|US.vss
    '               @LPTIM      : 12 bytes
    '               US          : 2 bytes
    '               Exchange    : 16 bytes
    '               Type        : 1 byte
    '               Data Offset : 4 bytes
    '           CA|Indices.vss
    '               @TSE        : 12 bytes
    '               CA          : 2 bytes
    '               Exchange    : 16 bytes
    '               Type        : 1 byte
    '               Data Offset : 4 bytes
    '...other symbols...
    '       Symbol Data
    '           US|US.vss|@LPTIM
    '               Num Bars In File: 4 bytes (Integer)
    '               Date        : 8 bytes (Double)
    '               Open        : 4 bytes (Single)
    '               High        : 4 bytes (Single)
    '               Low         : 4 bytes (Single)
    '               Close       : 4 bytes (Single)
    '               Volume      : 4 bytes (Single)

    'Maximum number of Mb to keep in memory - based on a 1Gb ram PC equivalent (minus 200Mb for safety)
    Private Const BYTES_PER_MB As Long = 1024 * 1024
    Private Const MAX_CONSUMED_MEMORY As Long = 1024 - 200
    Private Const MAX_MEMORY_FILE_SIZE As Long = 100 * BYTES_PER_MB 'Maximim Memory File Size to fit in Memory

    'Memory Buffer Size
    Private Const CHUNK_SIZE As Integer = 1024 * 1024 '1Mb

    'Current Version
    Private Const CURRENT_VERSION As Short = ONEFILE_VERSION_5

#End Region

#Region "Vars"

    Private msFileName As String
    Private msCountry As String
    Private mnSymbolType As enuSymbolType
    Private mnMaxNumBars As Integer
    Private mdEndDate As Date
    Private mbInitialized As Boolean
    Private mbLoadOnDemand As Boolean

    'Status variables
    Private mdelProgress As DelegateProgress
    Private mdelStatus As DelegateStatus
    Private mdelEnableCancel As DelegateEnableCancel
    Private mdelIsCancelled As DelegateIsCancelled
    Private mbStatusEnabled As Boolean
    Private mbCancelEnabled As Boolean
    Private mbUserStatus As Boolean
    Private mbUserCancel As Boolean

    'Control variables'
    Private mbFileLoaded As Boolean
    Private mbSymbolsLoaded As Boolean
    Private mbDataLoaded As Boolean
    Private mbDBUpdLoaded As Boolean
    Private mbDBUpdExists As Boolean
    Private mbUpdInProgress As Boolean

    'Cancel
    Private mbUserAbort As Boolean

    'Data Storage
    Private mListData As SortedList

    'Status Form to Show Operation Progress
    Private moStatusForm As frmBatchDownload

    'SQL Filter String to match Historical Data
    Private msListSQL As String

    'Empty Array for Open Interest
    Private mafOpenInt() As Single

    'Characters to trim from the fixed length strings of the cache file
    Private Shared TRIM_CHAR As Char() = " ".ToCharArray()

#End Region

#Region "Events"

    Public Event StatusMessage(ByVal sStatus As String)
    Public Event PercentDone(ByVal nPercent As Integer)

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' The file is sPath\sCountry\&lt;list name&gt;.osd. The folder is created if missing, and an
    ''' existing file with other max bars is moved aside.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sCountry As String, _
        ByVal nSymbolType As enuSymbolType, ByVal nMaxNumBars As Integer)

        'Set File name to store symbols
        msFileName = sPath & "\" & sCountry & "\" & SymbolTypeToList(nSymbolType) & ".osd"

        'Continue construction 
        CommonConstruct(sPath, sCountry, nSymbolType, nMaxNumBars)

    End Sub

    Public Sub New(ByVal sPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
        ByVal sFileName As String, ByVal nMaxNumBars As Integer)

        'Set File name to store symbols
        msFileName = sPath & "\" & sCountry & "\" & sFileName & ".osd"

        'Continue construction 
        CommonConstruct(sPath, sCountry, nSymbolType, nMaxNumBars)

    End Sub

    Public Sub CommonConstruct(ByVal sPath As String, ByVal sCountry As String, _
        ByVal nSymbolType As enuSymbolType, ByVal nMaxNumBars As Integer)

        Dim sDataPath As String = sPath & "\" & sCountry
        If Not System.IO.Directory.Exists(sDataPath) Then
            System.IO.Directory.CreateDirectory(sDataPath)
        End If

        'Create list SQL String
        msListSQL = String.Format("[Type] IN ({0},{1},{2})", CInt(enuSymbolType.enuStock), _
                            CInt(enuSymbolType.enuIndex), CInt(enuSymbolType.enuForeign))

        ' msListSQL above always covers stock, index and foreign types, whatever nSymbolType is.
        msCountry = sCountry
        mnSymbolType = nSymbolType
        mnMaxNumBars = nMaxNumBars
        mdEndDate = New Date(1900, 1, 1)

        mbStatusEnabled = True
        mbCancelEnabled = True

        'Create an empty array of open interest floats for quick setting to unused data
        ReDim mafOpenInt(2 * nMaxNumBars)

        'Check the File is consistent with the current nMaxNumBars
        CheckFileHeader()

    End Sub

    ''' <summary>
    ''' Unloads the data and disposes the status form. Terminate calls this too, and a later
    ''' Initialize can bring the instance back.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

        Unload()
        CloseStatusForm()
        GC.SuppressFinalize(Me)

    End Sub

    Public Shared Function GetCacheFileName(ByVal nSymbolType As enuSymbolType) As String
        Return SymbolTypeToList(nSymbolType) & ".osd"

    End Function

    Public Property StatusEnabled() As Boolean
        Get
            StatusEnabled = mbStatusEnabled
        End Get
        Set(ByVal bEnabled As Boolean)
            mbStatusEnabled = bEnabled
        End Set
    End Property

    Public Property CancelEnabled() As Boolean
        Get
            CancelEnabled = mbCancelEnabled
        End Get
        Set(ByVal bEnabled As Boolean)
            mbCancelEnabled = bEnabled
        End Set
    End Property

    'Max Number of Bars kept for each symbol
    Public Property MaxNumBars() As Integer
        Get
            MaxNumBars = mnMaxNumBars
        End Get
        Set(ByVal nMaxBars As Integer)
            mnMaxNumBars = nMaxBars

            'Update cache file
            CheckFileHeader()

        End Set
    End Property

    ''' <summary>
    ''' Without loading, only the header is read, and no file gives 1 Jan 1900. An unreadable header
    ''' renames the file to _err and throws an ApplicationException.
    ''' </summary>
    Public Function EndDate() As Date

        'Return internal end date if data has been loaded in memory
        If mbFileLoaded Then Return mdEndDate

        If Not System.IO.File.Exists(msFileName) Then
            EndDate = New Date(1900, 1, 1)
            Exit Function
        End If

        Dim oBinReader As System.IO.BinaryReader
        Dim oStream As System.IO.Stream
        oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)

        oBinReader = New System.IO.BinaryReader(oStream)

        Dim tHeader As TypeOneFileHeader
        Try
            tHeader.FromBinary(oBinReader)

            oBinReader.Close()

            EndDate = tHeader.dEndDate

        Catch oEx As System.Exception
            oBinReader.Close()

            'Rename file to keep original
            Dim sCorruptFile As String = msFileName & "_err"
            ' The unreadable file is kept as _err, so the next check finds no cache and rebuilds
            ' it.
            RenameFile(msFileName, sCorruptFile, 5)

            'Throw an ApplicationException
            Throw New ApplicationException(oEx.Message, oEx)

        End Try

    End Function

    'Initialize - Load the name of file but does not load data into memory
    Public Sub Initialize(ByVal bLoadOnDemand As Boolean)

        ' When the instance was already initialized, Terminate clears any callbacks set through
        ' InitializeStatus. InitializeStatus must then be called again after this call.
        Terminate()

        If Not mbUserStatus Then
            mdelProgress = AddressOf Progress
            mdelStatus = AddressOf Status
        End If

        CheckVersion()

        'Set load on demand option and load file if not set
        mbLoadOnDemand = bLoadOnDemand
        If Not mbLoadOnDemand Then
            CheckFile()
        End If

        mbInitialized = True

    End Sub

    'Terminate
    Public Sub Terminate()

        If mbInitialized Then
            'Reset to internal Status call back
            ResetUserStatus()

            Me.Dispose()

            mbInitialized = False

        End If

    End Sub

    Public Sub InitializeStatus(ByVal delStatus As DelegateStatus, ByVal delProgress As DelegateProgress, _
                    ByVal delIsCancelled As DelegateIsCancelled, _
                    ByVal delEnableCancel As DelegateEnableCancel)

        'Update status/progress with client variables
        mdelStatus = delStatus
        mdelProgress = delProgress
        mdelIsCancelled = delIsCancelled
        mdelEnableCancel = delEnableCancel

        ' The caller's callbacks are used only when status, progress and enable-cancel are all
        ' given. Cancellation is tracked separately.
        mbUserStatus = ((Not delStatus Is Nothing) And (Not delProgress Is Nothing) And (Not delEnableCancel Is Nothing))
        mbUserCancel = Not delIsCancelled Is Nothing
        mbUserAbort = False

    End Sub

    Public Sub ResetUserStatus()

        'Update status/progress with client variables
        mdelStatus = Nothing
        mdelProgress = Nothing
        mdelIsCancelled = Nothing
        mdelEnableCancel = Nothing
        mbUserCancel = False
        mbUserAbort = False
        mbUserStatus = False

    End Sub

    'Method: Exists
    'Purpose: Check if OneFile Already Exists
    Public Function Exists() As Boolean

        Return System.IO.File.Exists(msFileName)

    End Function

    'Method: BackupCacheFile
    'Purpose: Rename the cache file to save it for later
    Public Sub BackupCacheFile()

        If Not System.IO.File.Exists(msFileName) Then Exit Sub

        Dim sFileNameBackup As String = msFileName & ".orig"
        'Delete already existing backup file
        If System.IO.File.Exists(sFileNameBackup) Then
            System.IO.File.Delete(sFileNameBackup)
        End If

        'Backup main file
        RenameFile(msFileName, sFileNameBackup, 5)

        'Unload data
        Me.Unload()

        ' The current max bars are stored so RestoreCacheFile can put back the value that matches
        ' the backup's slot size.
        CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCachedOrig", Format(mnMaxNumBars))


    End Sub

    'Method: RestoreCacheFile
    'Purpose: Deletes the main file and renames back the backup cache file
    Public Sub RestoreCacheFile()

        Dim sFileNameBackup As String = msFileName & ".orig"
        If Not System.IO.File.Exists(sFileNameBackup) Then Exit Sub

        'Delete current main file
        If System.IO.File.Exists(msFileName) Then
            System.IO.File.Delete(msFileName)
        End If

        'Restore main file
        RenameFile(sFileNameBackup, msFileName, 5)

        'Unload data
        Me.Unload()

        'Restore max num bars back, if present
        Dim nNumBarsOrig As Integer = CInt(CIni.LoadStringFromIni(gsDalrizaINI, "OmniScan", "NumBarsCachedOrig", "0"))
        ' Without matching max bars, CheckFileHeader would move the restored file aside as
        ' inconsistent. The field is set directly, without calling CheckFileHeader.
        If nNumBarsOrig > 0 Then
            CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCached", Format(nNumBarsOrig))

            'Update max num bars
            Me.mnMaxNumBars = nNumBarsOrig

        End If

    End Sub

    Public ReadOnly Property Initialized() As Boolean
        Get
            Initialized = mbInitialized
        End Get
    End Property

    Public ReadOnly Property Loaded() As Boolean
        Get
            'Return TRUE only if all data is loaded in memory
            Loaded = mbFileLoaded
        End Get
    End Property

    Public Sub Create()
        'Use current DBCD connection
        Create(goDBCD, False)

    End Sub

    ''' <summary>
    ''' Rebuilds the cache for the current max bars, reading either the DB only or
    ''' modDataGlobal.LoadHistory, and then saves it. Does nothing unless IsFullOmniScan.
    ''' </summary>
    Public Sub Create(ByVal oDB As CFileDatabase, ByVal bDBDataOnly As Boolean)

        ' NOTE: We will not check if file exists. Initialize will do it and set the load on demand
        ' option on as well, preventing load through check file

        If IsFullOmniScan() Then

            Dim nNumSymbols As Integer, i As Integer

            Dim nStartTicks As Long = Now.Ticks
            Dim tBars() As TypeBar, nNumBars As Integer
            Dim bLoaded As Boolean
            Dim atSymbols() As TypeHistoryInfo
            Dim oSymbol As COneFileSymbol
            Dim dMinDate, dEndDate As Date

            Try
                mbUserAbort = False

                Status(TL("Building OmniScan Cache for Fast Technical Scans..."))

                'Use the DB Last Complete Date - so it can be the last day of the quarter
                If gbOmniScanEntitled Then
                    ' Entitled users get the DB's last complete date; everyone else is capped at
                    ' the last OmniScan entitled date.
                    mdEndDate = oDB.LastCompleteDate(msCountry, mnSymbolType)
                Else
                    mdEndDate = oDB.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                End If

                'Create list of symbols with at least one bar of data
                oDB.GetHistoryInfoSQL(msCountry, mnSymbolType, msListSQL, True, atSymbols, nNumSymbols)

                'Initialize List with Symbols to load with one day per symbol
                mListData = New SortedList(nNumSymbols)

                'Fill list with Symbols and add a Web bar of data
                For i = 0 To nNumSymbols - 1

                    'Load History and Check Result
                    If bDBDataOnly Then
                        bLoaded = oDB.LoadHistory(atSymbols(i).tSymbol, mdEndDate, mnMaxNumBars, tBars, nNumBars)
                    Else
                        bLoaded = modDataGlobal.LoadHistory(atSymbols(i).tSymbol, mdEndDate, mnMaxNumBars, tBars, nNumBars)
                    End If

                    ' Only symbols with a bar within 7 calendar days of the end date enter the
                    ' cache.
                    If bLoaded AndAlso nNumBars > 0 Then

                        'Create Symbol Entry only if current with data (7 calendar days worth of data)
                        If mdEndDate.Subtract(tBars(nNumBars - 1).dDate).Days <= 7 Then
                            oSymbol = New COneFileSymbol(atSymbols(i).tSymbol)
                            oSymbol.AppendBars(tBars, nNumBars)
                            mListData.Add(atSymbols(i).tSymbol.sSymbol.ToUpper, oSymbol)
                        End If

                    End If
                    System.Windows.Forms.Application.DoEvents()

                    If i Mod 10 = 0 Then Progress(CInt((i / nNumSymbols) * 100))

                Next i

                'Figure out Min Date
                If gbOmniScanEntitled Then
                    dEndDate = Date.MaxValue
                    ' Same window rule as in Load: 1.46 calendar days per bar, for example 250
                    ' bars give 365 days.
                    dMinDate = oDB.LastCompleteDate(msCountry, mnSymbolType).AddDays( _
                                    -CInt(mnMaxNumBars * 1.46))
                Else
                    dEndDate = oDB.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                    dMinDate = dEndDate.AddDays(- _
                                    CInt(mnMaxNumBars * 1.46))
                End If

                'Load into memory all the data from the DB
                LoadCachedSymbols(dMinDate, dEndDate, oDB.LastHistUpdateDate(msCountry, mnSymbolType), atSymbols, nNumSymbols)

                'Done reading whole file
                TraceTiming(nStartTicks, "Loading the data into memory took ")

                mbFileLoaded = True
                mbDataLoaded = True

            Finally
                CloseStatusForm()
            End Try

            'Save to cache file and reload the file to verify if all is well
            Save()

        End If

    End Sub

    ''' <summary>
    ''' Reads the whole cache into memory, replacing whatever was loaded, and then syncs it with the
    ''' DB. An unreadable file is renamed to _err and an ApplicationException is thrown; the next
    ''' CheckFile then rebuilds the cache.
    ''' </summary>
    Public Function Load() As Boolean
        ' NOTE: We will not check if file exists. Initialize will do it and set the load on demand
        ' option on as well, preventing load through check file

        'Maximum Buffer Size to read from the file in one shot
        Dim nMaxSize As Integer = CHUNK_SIZE * 5
        Dim oUtility As New PelviLix.CUtility()

        'Memory stream used when the whole file is read into memory
        Dim oMemStream As System.IO.MemoryStream = Nothing

        'Ensure file wasn't loaded before
        Unload()

        If Not System.IO.File.Exists(msFileName) Then
            Return False
        End If

        Dim nStartTicks As Long = Now.Ticks
        mbUserAbort = False

        'Add Display bar to activate the cancel button
        EnableCancel(False)

        'Minimum amount of information passed
        Try

            Status(TL("Loading OmniScan Cache File for Fast Technical Scans..."))
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()

            'Optimized method to read the whole file into memory only when there is enough RAM
            Dim oBinReader As System.IO.BinaryReader
            Dim oStream As System.IO.Stream
            oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
            ' The in-memory path needs three things: a file under 100 Mb, a file under twice the
            ' available memory, and room under MAX_CONSUMED_MEMORY (824 Mb) with a 50 Mb margin.
            ' Example: a 60 Mb file with 700 Mb consumed gives 810 < 824, so it is read into
            ' memory.
            If oStream.Length < MAX_MEMORY_FILE_SIZE AndAlso _
               oStream.Length < (2 * oUtility.AvailableMemory() * BYTES_PER_MB) Then

                'Make sure that the upper limit is not going to be crossed
                If oUtility.ConsumedMemory() + (oStream.Length / BYTES_PER_MB) + 50 < MAX_CONSUMED_MEMORY Then

                    'We are confident that we cannot go beyond the 1Gb ram limit

                    modOTError.Log("Loading cache file using optimized method. File Size={0}Mb, Memory Availabe={1}Mb, Memory Consumed={2}Mb", oStream.Length \ BYTES_PER_MB, oUtility.AvailableMemory(), oUtility.ConsumedMemory())

                    Try

                        Dim arrBuffer() As Byte, nIndex As Integer
                        ReDim arrBuffer(CInt(oStream.Length - 1))

                        nIndex = 0
                        Dim bLastChunk As Boolean
                        Do
                            If ProcessIsCancelled() Then
                                Throw New CPriviNix(enuGardaRix.enuUserAbort, _
                                    "Load One History File Aborted")
                            End If
                            ' Reads 5 Mb per pass so cancellation is checked between chunks. The
                            ' last pass reads only the remainder and ends the loop.
                            If nIndex + nMaxSize > oStream.Length Then
                                'last chunk
                                nMaxSize = CInt(oStream.Length - nIndex)
                                bLastChunk = True
                            End If

                            If oStream.Read(arrBuffer, nIndex, nMaxSize) = 0 Or bLastChunk Then
                                'done
                                Exit Do
                            End If

                            nIndex += nMaxSize
                            ' Reading fills 0 to 50 percent of the progress bar; decoding the
                            ' symbols below fills 50 to 100.
                            Progress(CInt((nIndex / oStream.Length) * 50))
                        Loop

                        'Create a memory stream using the loaded buffer
                        oMemStream = New System.IO.MemoryStream(arrBuffer)

                        'Deallocated byte array
                        arrBuffer = Nothing

                        'Force garbage collection
                        GC.Collect()

                        'Create binary reader
                        oBinReader = New System.IO.BinaryReader(oMemStream, System.Text.Encoding.ASCII)

                    Finally
                        'Close binary file and Free up resources from array
                        oStream.Close()
                        oStream = Nothing
                    End Try

                Else
                    modOTError.Log("Loading cache file using non-optimized method. File Size={0}Mb, Memory Availabe={1}Mb, Memory Consumed={2}Mb", oStream.Length \ BYTES_PER_MB, oUtility.AvailableMemory(), oUtility.ConsumedMemory())

                    'We can't go more than 1Gb
                    oBinReader = New System.IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

                End If

            Else
                modOTError.Log("Loading cache file using non-optimized method. File Size={0}Mb, Memory Availabe={1}Mb, Memory Consumed={2}Mb", oStream.Length \ BYTES_PER_MB, oUtility.AvailableMemory(), oUtility.ConsumedMemory())

                'We can't go more than 1Gb
                oBinReader = New System.IO.BinaryReader(oStream, System.Text.Encoding.ASCII)

            End If


            'Done reading whole file
            TraceTiming(nStartTicks, "Reading the whole file took ")
            nStartTicks = Now.Ticks

            Dim tHeader As TypeOneFileHeader
            Dim nSym As Integer, nNextSymbol As Integer
            Dim tSymbol As COneFileSymbol, tCurrSymbol As COneFileSymbol

            Dim bAddSymbol As Boolean

            Dim sInvalidDataFileName As String

            Try
                'Loop through symbols list and fill memory
                tHeader.FromBinary(oBinReader)
                ' The header's max bars replace the value given to the constructor, so offsets and
                ' later in-place writes follow the file.
                mnMaxNumBars = tHeader.nMaxNumBars
                mdEndDate = tHeader.dEndDate

                'Initialize Symbol List with a capacity
                mListData = New SortedList(tHeader.nNumSymbols)

                For nSym = 0 To tHeader.nNumSymbols - 1
                    If ProcessIsCancelled() Then
                        Throw New CPriviNix(enuGardaRix.enuUserAbort, _
                            "Load One History File Aborted")
                    End If

                    ' ReadBars leaves the stream in the data area, so each symbol record is found
                    ' again by absolute offset: 22 + nSym * 35.
                    nNextSymbol = TypeOneFileHeader.Size() + nSym * COneFileSymbol.SymbolSize()
                    oBinReader.BaseStream.Seek(nNextSymbol, IO.SeekOrigin.Begin)

                    tSymbol = New COneFileSymbol(oBinReader)

                    'Read Data in memory
                    tSymbol.ReadBars(oBinReader)

                    tCurrSymbol = CType(mListData(tSymbol.mtSymbol.sSymbol), COneFileSymbol)
                    bAddSymbol = True

                    'Check if symbol exists already
                    If Not tCurrSymbol Is Nothing Then

                        ' A duplicate key would make SortedList.Add throw. The entry whose last
                        ' bar is later wins; on a tie the one read first is kept.
                        If tSymbol.CompareLastDateTo(tCurrSymbol) > 0 Then
                            'Delete the last duplicate symbol encountered and replace with this one and keep newer data
                            mListData.Remove(tCurrSymbol.mtSymbol.sSymbol)

                        Else
                            'Duplicate but older data. Keep newest and delete this one.
                            bAddSymbol = False

                        End If

                    End If

                    If bAddSymbol Then
                        mListData.Add(tSymbol.mtSymbol.sSymbol, tSymbol)
                    End If

                    If nSym Mod 10 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                        Progress(50 + CInt((nSym / tHeader.nNumSymbols) * 50))
                    End If

                Next nSym

                'Close streams
                If oMemStream IsNot Nothing Then
                    oMemStream.Close()
                    oMemStream = Nothing
                End If

                If oStream IsNot Nothing Then
                    oStream.Close()
                    oStream = Nothing
                End If

                oBinReader.Close()
                oBinReader = Nothing

            Catch oEx As System.Exception

                'Close streams
                If oMemStream IsNot Nothing Then
                    oMemStream.Close()
                End If

                If oStream IsNot Nothing Then
                    oStream.Close()
                End If

                oBinReader.Close()

                If System.IO.File.Exists(msFileName) Then
                    'Rename file to keep original
                    sInvalidDataFileName = msFileName & "_err"
                    RenameFile(msFileName, sInvalidDataFileName, 5)
                End If

                'Throw an ApplicationException
                Throw New ApplicationException(oEx.Message, oEx)

            End Try

            'Done reading and loading symbol data
            mbDataLoaded = True
            mbSymbolsLoaded = True
            TraceTiming(nStartTicks, "Decoding the data took ")
            nStartTicks = Now.Ticks

            Dim atSymbols() As TypeHistoryInfo
            Dim nNumSymbols As Integer
            Dim dCDMinDate, dCDEndDate, dLastHistUpdateDate As Date

            'Check if updating and get updated symbols list
            If Not mbUpdInProgress AndAlso gbOmniScanInstalled Then

                ' Skipped while mbUpdInProgress is set, so the reload inside UpdateWithSavedData
                ' does not also sync with the DB.
                goDBCD.GetHistoryInfoSQL(msCountry, mnSymbolType, msListSQL, True, atSymbols, nNumSymbols)

                ' FixCacheData returns at once unless mbDataLoaded is set, which is why the flag
                ' is raised before this block. Only the entitled branch repairs the file.
                If gbOmniScanEntitled Then
                    dCDEndDate = Date.MaxValue
                    ' The window is mnMaxNumBars trading bars converted to calendar days at 1.46
                    ' per bar, so 250 bars give 365 days. Date.MaxValue leaves the end open.
                    dCDMinDate = goDBCD.LastCompleteDate(msCountry, mnSymbolType).AddDays( _
                                        -CInt(mnMaxNumBars * 1.46))

                    'Fix any corrupted data
                    FixCacheData(tHeader, atSymbols, nNumSymbols)

                Else
                    dCDEndDate = goDBCD.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                    dCDMinDate = dCDEndDate.AddDays( _
                                        -CInt(mnMaxNumBars * 1.46))

                End If

                dLastHistUpdateDate = goDBCD.LastHistUpdateDate(msCountry, mnSymbolType)


                'Load any unloaded symbols and update data with CD data
                LoadCachedSymbols(dCDMinDate, dCDEndDate, dLastHistUpdateDate, atSymbols, nNumSymbols)

            End If

            'Done Loading and Updating cache file
            mbFileLoaded = True

            TraceTiming(nStartTicks, "Loading new symbols took ")

        Finally

            'Enable the Cancel button
            EnableCancel(True)

            'Close the progress window
            CloseStatusForm()

        End Try

        ForceGC()

        Return True

    End Function

    'Method: LoadSymbolsInfo
    'Purpose: Load Only Symbols Information to IsXXX Capabilities
    Public Function LoadSymbolsInfo() As Boolean

        ' NOTE: We will not check if file exists. Initialize will do it and set the load on demand
        ' option on as well, preventing load through check file

        'Ensure file wasn't loaded before
        If mbFileLoaded Or mbSymbolsLoaded Then
            Return True
        End If

        If Not System.IO.File.Exists(msFileName) Then
            Return False
        End If

        'Disable Cancel
        mbUserAbort = False
        mbSymbolsLoaded = False

        Dim oBinReader As System.IO.BinaryReader
        Dim oStream As System.IO.Stream
        oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)

        oBinReader = New System.IO.BinaryReader(oStream)

        Dim nStartTicks As Long = Now.Ticks

        Dim tHeader As TypeOneFileHeader
        'Minimum amount of information passed
        Try

            tHeader.FromBinary(oBinReader)
            ' An older-version file, or one whose end date is behind the DB history update, goes
            ' through a full Load, which can repair and rewrite it. The bars are then dropped and
            ' only the symbol list is kept.
            If IsCacheFileCorrupted(tHeader) Then

                'Close file and Load Symbol Information
                oBinReader.Close()

                mbSymbolsLoaded = Load()

                'Clear Symbols data
                If mbSymbolsLoaded Then
                    ' UnloadData clears mbFileLoaded and mbDataLoaded but leaves mbSymbolsLoaded
                    ' set, so later calls here return early.
                    UnloadData()
                End If

            Else

                Dim tSymbol As COneFileSymbol
                Dim nSym As Integer, nNextSymbol As Integer
                Dim tCurrSymbol As COneFileSymbol

                'Initialize Symbol List with a capacity
                mnMaxNumBars = tHeader.nMaxNumBars
                mdEndDate = tHeader.dEndDate
                mListData = New SortedList(tHeader.nNumSymbols)

                Dim bAddSymbol As Boolean

                For nSym = 0 To tHeader.nNumSymbols - 1

                    nNextSymbol = TypeOneFileHeader.Size() + nSym * COneFileSymbol.SymbolSize()
                    oBinReader.BaseStream.Seek(nNextSymbol, IO.SeekOrigin.Begin)

                    'Load symbol from cache file
                    tSymbol = New COneFileSymbol(oBinReader)

                    tCurrSymbol = CType(mListData(tSymbol.mtSymbol.sSymbol), COneFileSymbol)
                    bAddSymbol = True

                    'Check if symbol exists already
                    If Not tCurrSymbol Is Nothing Then

                        ' Bars are read only to decide which duplicate is newer, and then both are
                        ' disposed. The kept entry therefore carries symbol information and
                        ' offsets but no bars.
                        tSymbol.ReadBars(oBinReader)
                        tCurrSymbol.ReadBars(oBinReader)

                        If tSymbol.CompareLastDateTo(tCurrSymbol) > 0 Then
                            'Record Info Only. If needed to update we will load the whole file
                            mListData.Remove(tCurrSymbol.mtSymbol.sSymbol)

                        Else
                            'Duplicate but older data. Keep newest and delete this one.
                            bAddSymbol = False

                        End If

                        'We Won't Need the Data for now. Just Symbols information
                        'Clean Up Data
                        tSymbol.Dispose()
                        tCurrSymbol.Dispose()

                    End If

                    'Add Symbol
                    If bAddSymbol Then
                        mListData.Add(tSymbol.mtSymbol.sSymbol, tSymbol)
                    End If

                Next nSym

                'Close stream
                oBinReader.Close()
                mbSymbolsLoaded = True

            End If

        Catch oEx As System.Exception
            mbSymbolsLoaded = False

            'Close stream
            oBinReader.Close()

            If System.IO.File.Exists(msFileName) Then
                Dim sInvalidDataFileName As String = msFileName & "_err"
                RenameFile(msFileName, sInvalidDataFileName, 5)
            End If

            'Throw an ApplicationException
            Throw New ApplicationException(oEx.Message, oEx)

        End Try

        TraceTiming(nStartTicks, "Loading Symbol Information Only data took ")

        'Return result
        LoadSymbolsInfo = mbSymbolsLoaded

    End Function

    ''' <summary>
    ''' Does nothing unless the whole file is loaded.
    ''' </summary>
    Public Sub Save()

        'Check if file is loaded
        If Not mbFileLoaded Then Exit Sub

        'Write mem data to file
        CleanupCacheData()
        ' CleanupCacheData runs first so stale symbols are not written. Correction files are
        ' deleted only after the write succeeds: SaveInternal rethrows on failure, and the
        ' corrections are still needed then.
        SaveInternal()

        'When Saving Cache files make sure that all Corrections are deleted since data is already corrected in Cache file
        DeleteCacheCorrectionFiles()

    End Sub

    'Method: Unload
    'Purpose: Remove data from memory
    Public Sub Unload()

        'Check if we need to unload information
        If mbFileLoaded Or mbSymbolsLoaded Or mbDataLoaded Then

            ' Bars are disposed first, then the symbol entries are dropped.
            UnloadData()

            'Clear historical data
            mListData.Clear()

            'Reset Control Variables
            mbFileLoaded = False
            mbSymbolsLoaded = False
            mbDataLoaded = False

            ForceGC()

        End If

    End Sub

    'Method: UnloadData - Clean symbols' data
    Public Sub UnloadData()
        'Unload Data but record all the information
        If mbDataLoaded Then
            Dim oSymbol As COneFileSymbol
            For Each oSymbol In mListData.Values()
                oSymbol.Dispose()
            Next

            'Reset Flags
            mbDataLoaded = False
            mbFileLoaded = False

        End If

    End Sub

    'Method: RefreshCache
    'Purpose: Reload Symbols data
    Public Sub RefreshCache()

        If Not mbFileLoaded Then Exit Sub

        'Refresh data in memory after an update in order not to wait for the next day and capture data
        '   that might be saved during an update from a previous day
        Dim dCDMinDate, dCDEndDate As Date, dLastHistUpdateDate As Date

        If gbOmniScanEntitled Then
            dCDEndDate = Date.MaxValue
            dLastHistUpdateDate = goDBCD.LastCompleteDate(msCountry, mnSymbolType)
            dCDMinDate = dLastHistUpdateDate.AddDays(-CInt(mnMaxNumBars * 1.46))
        Else
            dCDEndDate = goDBCD.LastOmniScanEntitledDate(msCountry, mnSymbolType)
            dCDMinDate = dCDEndDate.AddDays(-CInt(mnMaxNumBars * 1.46))
        End If

        'Reload only data that exists in memory
        Dim oSymbol As COneFileSymbol
        For Each oSymbol In mListData.Values()
            ' Only symbols already in memory are refreshed; new DB symbols are not added here.
            oSymbol.LoadCachedData(dCDMinDate, dCDEndDate)
        Next

    End Sub

    ''' <summary>
    ''' Loads the cache if needed. With no symbols, the result is an empty array and False.
    ''' </summary>
    Public Function GetSymbols(ByRef atSymbols() As TypeSymbol, _
        ByRef nNumSymbols As Integer) As Boolean

        CheckFile()

        'Did we find symbols?
        If mListData Is Nothing Then nNumSymbols = 0 Else nNumSymbols = mListData.Count()
        ReDim atSymbols(nNumSymbols - 1)

        If nNumSymbols > 0 Then

            Dim oSymbol As COneFileSymbol, i As Integer
            For i = 0 To mListData.Count - 1
                oSymbol = CType(mListData.GetByIndex(i), COneFileSymbol)
                atSymbols(i) = oSymbol.mtSymbol
            Next i

        End If

        Return (nNumSymbols > 0)

    End Function

    ''' <summary>
    ''' A market date on or before 1 Jan 1900 asks for the full buffers.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, _
            ByVal dMarketDate As Date, ByVal nNumBarsToLoad As Integer, _
            ByRef adDate() As Date, _
            ByRef afOpen() As Single, ByRef afHigh() As Single, _
            ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
            ByRef afOpenInt() As Single, ByRef nNumBars As Integer) As Boolean

        'Check if we need to load information and load data if needed
        If mbLoadOnDemand Then CheckFile()

        'Check if file is loaded
        If Not mbFileLoaded Then
            Return False
        End If

        'Search for Symbol
        Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
        If oSymbol Is Nothing Then
            Return False
        End If

        'Get Full Data Buffers directly
        If dMarketDate <= New Date(1900, 1, 1) Then
            ' The cache's own arrays are handed out without copying. Callers share them, any write
            ' into them changes the cache, and the arrays can be longer than nNumBars.
            adDate = oSymbol.madDate
            afOpen = oSymbol.mafOpen
            afHigh = oSymbol.mafHigh
            afLow = oSymbol.mafLow
            afClose = oSymbol.mafClose
            afVolume = oSymbol.mafVolume
            ' A single zero-filled array of 2 * max bars + 1 elements, sized at construction, is
            ' shared by every caller.
            afOpenInt = mafOpenInt
            nNumBars = oSymbol.mnNumBars
        Else
            nNumBars = oSymbol.GetPartialData(dMarketDate, nNumBarsToLoad, adDate, afOpen, afHigh, _
                afLow, afClose, afVolume)
            ' Partial data gets a new zeroed open interest array of the same length.
            ReDim afOpenInt(nNumBars - 1)
        End If
        Return (nNumBars > 0)

    End Function

    ''' <summary>
    ''' Unknown symbols are added in memory only. They have no file slot until the next full save.
    ''' </summary>
    Public Sub AppendHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, _
        ByVal nNumBars As Integer)

        'Check if we need to load information and load file if needed
        If mbLoadOnDemand Then CheckFile()

        'Check if file is loaded
        If Not mbFileLoaded Then
            Exit Sub
        End If

        'Append bars to file
        Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
        If oSymbol Is Nothing Then
            oSymbol = New COneFileSymbol(tSymbol)
            mListData.Add(tSymbol.sSymbol.ToUpper, oSymbol)
        End If
        oSymbol.AppendBars(atBars, nNumBars)

    End Sub

    Public Function BeginWrite() As System.IO.BinaryWriter

        ' The offsets of every symbol have to be in memory before any in-place write.
        If Not LoadSymbolsInfo() Then
            Throw New ApplicationException("LoadSymbolsInfo failed. Cannot start writting to the file")
        End If

        'Open Binary File in Write Mode and position BinaryWriter to the first Symbol Data Area Address
        Dim oStream As System.IO.Stream
        ' FileMode.Open does not truncate, so symbol records and bar slots are overwritten in
        ' place at the offsets loaded by LoadSymbolsInfo. The caller owns the writer and must pass
        ' it to EndWrite.
        oStream = New System.IO.FileStream(msFileName, IO.FileMode.Open, IO.FileAccess.Write)
        Return New System.IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)

    End Function

    Public Sub EndWrite(ByVal oBinWriter As System.IO.BinaryWriter)

        oBinWriter.Close()

    End Sub

    Public Sub UpdateSymbolsData(ByVal atSymbols() As TypeSymbol, ByVal nNumSymbols As Integer, _
            ByVal bSavedOnly As Boolean)

        If Not IsFullOmniScan() Then Exit Sub

        If nNumSymbols = 0 Then Exit Sub

        Dim nStartTicks As Long = Now.Ticks

        'Get the file ready to write
        Dim oBinWriter As System.IO.BinaryWriter = BeginWrite()

        Try
            Dim i As Integer
            For i = 0 To nNumSymbols - 1
                ' Each symbol is reloaded (from saved history only when bSavedOnly), overwritten
                ' wholesale and written into its slot.
                UpdateSymbolData(atSymbols(i), bSavedOnly, True, True, oBinWriter)
            Next i

        Finally
            'End Write
            EndWrite(oBinWriter)

        End Try

        TraceTiming(nStartTicks, "Updating data for " & nNumSymbols.ToString & " symbols took ")

    End Sub

    'Method: RenameSymbols
    'Purpose: Rename Symbols in batch
    Public Sub RenameSymbols(ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer)

        If nNumRenRecs = 0 Then Exit Sub

        Dim nStartTicks As Long = Now.Ticks

        ' The DB's last updated date is the freshness reference that every rename checks against.
        Dim dLastUpdatedDate As Date = goDBCD.LastUpdatedDate(msCountry, mnSymbolType)

        'Get the file ready to write
        Dim oBinWriter As System.IO.BinaryWriter = BeginWrite()

        Try
            Dim i As Integer
            For i = 0 To nNumRenRecs - 1
                RenameSymbol(dLastUpdatedDate, atRenRecs(i).tOldSym, atRenRecs(i).tNewSym, oBinWriter)
            Next i

        Finally
            'End Write
            EndWrite(oBinWriter)

        End Try

        TraceTiming(nStartTicks, "Renaming " & nNumRenRecs.ToString & " symbols took ")

    End Sub

    Public Function UpdateSymbolData(ByVal tSymbol As TypeSymbol, ByVal bSavedOnly As Boolean, _
            ByVal bOverwriteAll As Boolean, ByVal bSaveInFile As Boolean, _
            ByVal oBinWriter As System.IO.BinaryWriter) As Boolean

        'Update and save bars to symbol

        'Don't update/save cache if OmniScan Not installed
        If Not IsFullOmniScan() Then Return False

        'Check if we need to update memory or save into file
        If Not bSaveInFile And Not mbFileLoaded Then
            ' We are being asked to update the data in memory 
            ' while the file is not load in memory. That is not allowed.

            Return False

        End If

        'Check if symbol exists
        Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
        If oSymbol Is Nothing Then
            Return False
        End If

        'Load current symbol Data
        Dim atBars() As TypeBar, nNumBars As Integer
        ' bSavedOnly reads saved history only; otherwise modDataGlobal.LoadHistory is read up to
        ' Date.MaxValue.
        If bSavedOnly Then
            'load save symbol history only
            LoadSavedHistoryEx(tSymbol, mnMaxNumBars, False, atBars, nNumBars)
        Else
            'Make sure. Don't pass mnNumBars cause you won't get a new end date and will miss the new bar
            modDataGlobal.LoadHistory(tSymbol, Date.MaxValue, mnMaxNumBars, atBars, nNumBars)
        End If

        'Update Internal and Save in File Data
        Dim bUpdated As Boolean = oSymbol.UpdateData(atBars, nNumBars, mnMaxNumBars, bOverwriteAll)

        If bSaveInFile Then
            'Save Data to file
            SaveSymbolHistory(oSymbol, oBinWriter)

        End If

        Return bUpdated

    End Function

    Public Function UpdateSymbolData(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, _
        ByVal nNumBars As Integer, ByVal bOverwriteAll As Boolean, ByVal bSaveInFile As Boolean, _
        ByVal oBinWriter As System.IO.BinaryWriter) As Boolean

        'Don't update/save cache if OmniScan Not installed
        If Not IsFullOmniScan() Then Return False

        'Check if we need to update memory or save into file
        If Not bSaveInFile And Not mbFileLoaded Then
            ' We are being asked to update the data in memory 
            ' while the file is not load in memory. That is not allowed.

            Return False

        End If

        'Check if symbol exists
        Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
        If oSymbol Is Nothing Then
            Return False
        End If

        'Update Internal and Save in File Data
        Dim bUpdated As Boolean = oSymbol.UpdateData(atBars, nNumBars, mnMaxNumBars, bOverwriteAll)

        If bSaveInFile Then
            'Save Data to file
            SaveSymbolHistory(oSymbol, oBinWriter)

        End If

        Return bUpdated

    End Function

    Public Sub RenameSymbol(ByVal dEndDate As Date, ByVal tOldSymbol As TypeSymbol, _
                        ByVal tNewSymbol As TypeSymbol, ByVal oBinWriter As System.IO.BinaryWriter)

        'Rename Symbol
        Dim oOldSymbol As COneFileSymbol = CType(mListData(tOldSymbol.sSymbol.ToUpper), COneFileSymbol)
        Dim oNewSymbol As COneFileSymbol = CType(mListData(tNewSymbol.sSymbol.ToUpper), COneFileSymbol)

        'If neither symbol is found or new symbol is found but not updated, return
        If (oOldSymbol Is Nothing AndAlso (oNewSymbol Is Nothing OrElse oNewSymbol.mlSymbolOffset = 0)) _
                        Or (oNewSymbol Is Nothing AndAlso (oOldSymbol Is Nothing OrElse oOldSymbol.mlSymbolOffset = 0)) Then Exit Sub

        'Since the end_date of history can advance not by 1 day only but more, we load 10 more bars
        ' and make sure that we get the latest symbol information

        'Load new symbol data
        Dim atBars() As TypeBar, nNumBars As Integer
        ' UpdateData trims the extra 10 bars back to mnMaxNumBars before anything is written.
        modDataGlobal.LoadHistory(tNewSymbol, Date.MaxValue, mnMaxNumBars + 10, atBars, nNumBars)

        'If no data then don't rename  
        If nNumBars = 0 Then Exit Sub

        'If data is old then skip
        If dEndDate.Subtract(atBars(nNumBars - 1).dDate).Days > 7 Then Exit Sub

        'Rename symbol only if new data is current
        If Not oOldSymbol Is Nothing Then
            ' Only the memory entry is removed. The old symbol's records on disk stay as they are
            ' unless the new symbol takes over its slot below.
            mListData.Remove(tOldSymbol.sSymbol.ToUpper)
        End If

        'Check if new symbol is present or not
        If oNewSymbol Is Nothing Then
            ' Here oOldSymbol is never Nothing: the check above exits when both are missing, or
            ' when the new one is missing and the old one has no slot.
            oNewSymbol = New COneFileSymbol(tNewSymbol)
            oNewSymbol.mlSymbolOffset = oOldSymbol.mlSymbolOffset
            oNewSymbol.mnBarsOffset = oOldSymbol.mnBarsOffset

            'Save symbol to file
            SaveSymbolInfo(oNewSymbol, oBinWriter)

            'Add symbol into list
            mListData.Add(tNewSymbol.sSymbol.ToUpper, oNewSymbol)

        Else
            ' A cached new symbol without a slot takes over the old symbol's slot. oOldSymbol is
            ' present here, because the check above exits when it is missing and this offset is 0.
            If oNewSymbol.mlSymbolOffset = 0 Then
                oNewSymbol.mlSymbolOffset = oOldSymbol.mlSymbolOffset
                oNewSymbol.mnBarsOffset = oOldSymbol.mnBarsOffset

                'Save symbol to file
                SaveSymbolInfo(oNewSymbol, oBinWriter)

            End If

        End If

        'Update symbol's data and save in file
        oNewSymbol.UpdateData(atBars, nNumBars, mnMaxNumBars, True)
        SaveSymbolHistory(oNewSymbol, oBinWriter)

    End Sub

    Public Function ApplySplit(ByVal oSplit As CSymbolSplit) As Boolean

        'Check if we need to load information and load data if needed
        If mbLoadOnDemand Then CheckFile()

        'Check if file is loaded
        If Not mbFileLoaded Then
            Return False
        End If

        'Search for Symbol
        Dim oSymbol As COneFileSymbol = _
            CType(mListData(oSplit.tSymbol.sSymbol.ToUpper), COneFileSymbol)

        If oSymbol Is Nothing Then
            Return False

        Else
            Return oSymbol.ApplySplit(oSplit)

        End If

    End Function

    Public Sub CheckFile()
        ' A missing file is built and saved by Create, then read back by Load so the saved file is
        ' decoded once. With DownloadFLSymbolsOnly nothing is built and mbFileLoaded stays False.
        If Not mbFileLoaded Then

            If Not System.IO.File.Exists(msFileName) Then
                If goGlobals.DownloadFLSymbolsOnly Then Return
                'Create Cache File on the fly
                Create()
            End If

            'File was already created but not read in memory. Let's do it.
            Load()

        End If
    End Sub

#End Region

#Region "Helper Functions"

    'Helper Functions
    Private Sub SaveInternal()

        'Check if List has any Symbol Data
        If mListData Is Nothing Then Exit Sub

        ' Writes the full file: the header, then every symbol record, then one data slot of
        ' DataSize(mnMaxNumBars) per symbol in list order.
        Dim sFileToSave$ = Nothing
        Dim i%
        Dim oStream As System.IO.Stream = Nothing
        Dim oMemStream As System.IO.MemoryStream = Nothing

        'Minimum amount of information passed

        Dim nStartTicks As Long = Now.Ticks

        'Add Display bar to activate the cancel button
        EnableCancel(False)
        mbUserAbort = False

        Try
            Status(TL("Saving OmniScan Cache File for Fast Technical Scans..."))
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()

            Dim oBinWriter As System.IO.BinaryWriter
            Dim tHeader As TypeOneFileHeader, oSymbol As COneFileSymbol

            'Check file size to see if we can hold the whole cache stream in memory
            Dim nEstimatedFileSize As Integer = TypeOneFileHeader.Size() + (mListData.Count * (COneFileSymbol.SymbolSize() + COneFileSymbol.DataSize(mnMaxNumBars)))
            ' Writing goes to a temporary file that replaces the cache only after the whole write
            ' succeeds. A failure or a cancel therefore leaves the previous file in place.
            sFileToSave = msFileName & "tmp"
            oStream = New System.IO.FileStream(sFileToSave, System.IO.FileMode.Create, System.IO.FileAccess.Write)

            'Allocate File space
            oStream.SetLength(nEstimatedFileSize)

            ' Below 100 Mb the whole file is built in memory and copied to disk at the end. Larger
            ' files are written directly, using the same seeks.
            If nEstimatedFileSize < MAX_MEMORY_FILE_SIZE Then

                'Create temp memory buffer to copy the stream later
                oMemStream = New System.IO.MemoryStream(nEstimatedFileSize)
                oBinWriter = New System.IO.BinaryWriter(oMemStream, System.Text.Encoding.ASCII)

            Else

                'Pointless, keeping in memory. Write directly to the file
                oBinWriter = New System.IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)

            End If

            Try
                'Fill up file header. Total Symbol Country provided but not type since it is in the file name
                tHeader = New TypeOneFileHeader(CURRENT_VERSION, mnMaxNumBars)

                ' Starts below any real date and ends as the latest last-bar date over all
                ' symbols; with no bars at all it stays Date.MinValue. The corrupted flag is
                ' written as zero, because this constructor never sets it.
                tHeader.dEndDate = Date.MinValue
                tHeader.nNumSymbols = mListData.Count

                'Write Symbol Information first
                For i = 0 To mListData.Count - 1
                    If ProcessIsCancelled() Then
                        Throw New CPriviNix(enuGardaRix.enuUserAbort, _
                            "Save One History File Aborted")
                    End If

                    oSymbol = CType(mListData.GetByIndex(i), COneFileSymbol)

                    'Keep the biggest end date for the cache file header
                    If oSymbol.mnNumBars > 0 AndAlso oSymbol.madDate(oSymbol.mnNumBars - 1) > tHeader.dEndDate Then
                        tHeader.dEndDate = oSymbol.madDate(oSymbol.mnNumBars - 1)
                    End If

                    'Get directly the offset for faster processing
                    oSymbol.mlSymbolOffset = TypeOneFileHeader.Size() + i * COneFileSymbol.SymbolSize()
                    ' Slots have a fixed size, so every offset follows from the position in the
                    ' list. Example: with 100 symbols and i = 2, the symbol record is at 22 + 2 *
                    ' 35 = 92 and the bars at 22 + 100 * 35 + 2 * DataSize(mnMaxNumBars). In-place
                    ' writes through BeginWrite rely on these offsets matching the file on disk.
                    oSymbol.mnBarsOffset = TypeOneFileHeader.Size() + mListData.Count * COneFileSymbol.SymbolSize() + _
                                           i * COneFileSymbol.DataSize(mnMaxNumBars)

                    oBinWriter.BaseStream.Seek(oSymbol.mlSymbolOffset, System.IO.SeekOrigin.Begin)
                    oSymbol.ToBinary(oBinWriter)
                    oBinWriter.BaseStream.Seek(oSymbol.mnBarsOffset, System.IO.SeekOrigin.Begin)
                    oSymbol.WriteBars(oBinWriter, mnMaxNumBars)
                    System.Windows.Forms.Application.DoEvents()
                    If i Mod 10 = 0 Then Progress(CInt((i / mListData.Count) * 100))

                Next i

                'Save the file header
                oBinWriter.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
                ' The header is written last because its end date is only known after every symbol
                ' has been visited.
                tHeader.ToBinary(oBinWriter)

                'If we are working with a memory stream, copy it to file in a faster way
                If Not oMemStream Is Nothing Then

                    Dim arrByte() As Byte
                    ' GetBuffer returns the underlying buffer, which can be longer than the
                    ' stream. Only Length bytes are copied, in 1 Mb chunks.
                    arrByte = oMemStream.GetBuffer()
                    Dim nIndex As Integer = 0
                    Do
                        If nIndex + CHUNK_SIZE > oMemStream.Length Then
                            'last chunk
                            oStream.Write(arrByte, nIndex, CInt(oMemStream.Length - nIndex))
                            Exit Do
                        End If
                        oStream.Write(arrByte, nIndex, CHUNK_SIZE)
                        nIndex += CHUNK_SIZE
                    Loop

                    'Deallocate memory stream
                    oMemStream.Close()

                End If

                'Close file
                oStream.Close()

                oBinWriter.Close()

                'Rename temporary file to cache file
                RenameFile(sFileToSave, msFileName, 5)

            Catch oEx As System.Exception
                'Dealocate Memory Stream in case of Error
                If Not oMemStream Is Nothing Then oMemStream.Close()
                oBinWriter.Close()

                If Not oStream Is Nothing Then
                    oStream.Close()
                    System.IO.File.Delete(sFileToSave)
                End If

                'Throw an ApplicationException
                Throw New ApplicationException(oEx.Message, oEx)

            End Try

            TraceTiming(nStartTicks, "Saving the data from memory took ")

        Finally
            'Enable the Cancel button
            EnableCancel(True)

            'Close the progress window
            CloseStatusForm()

        End Try

    End Sub

    ''' <summary>
    ''' Adds DB symbols missing from memory and brings each listed DB symbol's bars up to date.
    ''' Symbols that exist only in memory are not touched.
    ''' </summary>
    Private Sub LoadCachedSymbols(ByVal dMinDate As Date, ByVal dEndDate As Date, _
                ByVal dLastHistUpdateDate As Date, ByVal atSymbols() As TypeHistoryInfo, _
                ByVal nNumSymbols As Integer)
        Dim oSymbol As COneFileSymbol
        Dim i As Integer, bLoaded As Boolean

        For i = 0 To nNumSymbols - 1

            oSymbol = CType(mListData(atSymbols(i).tSymbol.sSymbol.ToUpper), COneFileSymbol)
            If oSymbol Is Nothing Then
                oSymbol = New COneFileSymbol(atSymbols(i).tSymbol)
                bLoaded = False
            Else
                bLoaded = True
            End If

            ' A symbol missing from the cache but current in the DB (last bar within 7 days of the
            ' last history update) gets its history loaded up to mnMaxNumBars. Every other symbol
            ' only gets data inside the date window.
            If Not bLoaded AndAlso dLastHistUpdateDate.Subtract(atSymbols(i).dEndDate.Date).Days <= 7 Then
                'New symbol must check record info to be sure there is new data
                'Load all data since we won't do a catch up at the end
                ' Also, the initial file had no function to force a Load All symbols data

                'Otherwise. This happens when we move a cache file from a user to another and they are not in sync
                oSymbol.LoadAllData(mnMaxNumBars)
                modOTError.Log("{0} not found in the cache file. Loaded entire data ({1} - {2}.", _
                    atSymbols(i).tSymbol.sSymbol, DateFormatToUS(atSymbols(i).dStartDate), _
                    DateFormatToUS(atSymbols(i).dEndDate))

            Else
                'Sync. Load Cached Data
                oSymbol.LoadCachedData(dMinDate, dEndDate)

            End If

            ' Date.MaxValue means there is no upper bound, so any symbol with bars is accepted.
            ' Otherwise its last bar must be within 7 days of dEndDate. Symbols already in the
            ' list stay whatever their age; CleanupCacheData removes stale ones on save.
            If oSymbol.mnNumBars > 0 AndAlso (dEndDate = Date.MaxValue OrElse _
                    dEndDate.Subtract(oSymbol.madDate(oSymbol.mnNumBars - 1)).Days <= 7) Then
                If Not bLoaded Then mListData.Add(atSymbols(i).tSymbol.sSymbol.ToUpper, oSymbol)

            End If

            If (i Mod 10 = 0) Then System.Windows.Forms.Application.DoEvents()

        Next i

    End Sub

    Private Sub SaveSymbolHistory(ByVal oSymbol As COneFileSymbol, _
        ByVal oBinWriter As System.IO.BinaryWriter)
        ' Offset 0 marks a symbol with no slot in the file yet (position 0 holds the header). Such
        ' a symbol is skipped here and only reaches disk on the next full save.
        If oSymbol.mnBarsOffset = 0 Then
            Exit Sub
        End If

        'Save only symbol data to file
        oBinWriter.BaseStream.Seek(oSymbol.mnBarsOffset, System.IO.SeekOrigin.Begin)
        oSymbol.WriteBars(oBinWriter, mnMaxNumBars)
    End Sub

    Private Sub SaveSymbolInfo(ByVal oSymbol As COneFileSymbol, _
        ByVal oBinWriter As System.IO.BinaryWriter)
        ' Same rule as SaveSymbolHistory: offset 0 means the file holds no record for this symbol.
        If oSymbol.mlSymbolOffset = 0 Then
            Exit Sub
        End If
        'Save only symbol Information to file
        oBinWriter.BaseStream.Seek(oSymbol.mlSymbolOffset, System.IO.SeekOrigin.Begin)
        oSymbol.ToBinary(oBinWriter)
    End Sub

    'Method: CheckVersion
    'Purpose: Delete cache files older than version 3
    Public Sub CheckVersion()

        Dim tHeader As TypeOneFileHeader

        If Not System.IO.File.Exists(msFileName) Then Exit Sub

        Dim oStream As System.IO.Stream
        oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
        Try
            Dim oBinReader As New System.IO.BinaryReader(oStream, System.Text.Encoding.ASCII)
            Try
                tHeader.FromBinary(oBinReader)

                'Close file before deleting it
                oStream.Close()
                oStream = Nothing

                ' Files below version 3 are deleted rather than converted. The stream is closed
                ' first because the file cannot be deleted while this stream holds it open.
                If tHeader.nVersion < ONEFILE_VERSION_3 Then
                    System.IO.File.Delete(msFileName)
                End If

            Finally
                oBinReader.Close()
            End Try

        Finally
            If oStream IsNot Nothing Then
                oStream.Close()
            End If
        End Try

    End Sub

    'Method: CleanupCacheData
    'Purpose: Remove symbols without data or with data older than 7 days from the last complete date
    Private Sub CleanupCacheData()

        If Not mbDataLoaded Then Exit Sub

        Dim i As Integer
        Dim oSymbol As COneFileSymbol

        ' i advances only when nothing is removed, because RemoveAt shifts the next entry into
        ' position i.
        Do While mListData.Count > 0 AndAlso i < mListData.Count
            oSymbol = CType(mListData.GetByIndex(i), COneFileSymbol)
            ' Drops symbols with no bars, and symbols whose last bar is more than 7 days before
            ' gdStocksLastCompleteDate.
            If oSymbol.mnNumBars = 0 OrElse gdStocksLastCompleteDate.Subtract(oSymbol.madDate(oSymbol.mnNumBars - 1)).Days > 7 Then
                mListData.RemoveAt(i)
            Else
                i += 1
            End If
        Loop

    End Sub


#End Region

#Region "Status Functions"

    Public Delegate Sub DelegateProgress(ByVal nProgress As Integer)
    Public Delegate Sub DelegateStatus(ByVal sStatus As String)

    Private Sub Status(ByVal sMessage As String)
        ' Without caller callbacks, the internal status form is created on first use.
        If mbStatusEnabled Then
            If mbUserStatus Then
                mdelStatus.Invoke(sMessage)

            Else
                CheckStatusForm()
                moStatusForm.SetStatusMessage(sMessage)
                System.Windows.Forms.Application.DoEvents()

            End If
        End If
    End Sub

    Private Sub Progress(ByVal nProgress As Integer)
        If mbStatusEnabled Then
            If mbUserStatus Then
                mdelProgress.Invoke(nProgress)

            Else
                CheckStatusForm()
                moStatusForm.SetProgressOverall(nProgress)
                System.Windows.Forms.Application.DoEvents()

            End If
        End If
    End Sub

#End Region

#Region "Cancel Functions"

    Private Function ProcessIsCancelled() As Boolean
        ' With cancel disabled nothing is ever cancelled. Without a caller callback, only Abort
        ' from the internal form sets mbUserAbort.
        If mbCancelEnabled Then
            If mbUserCancel Then
                'See of data update is cancelled. If cancelled throw exception.
                ProcessIsCancelled = mdelIsCancelled.Invoke()
            Else
                ProcessIsCancelled = mbUserAbort
            End If
        Else
            ProcessIsCancelled = False
        End If
    End Function

    'Used Only by Internal Status Form - The Update Mainform uses its own form
    Private Sub Abort(ByVal bFormClosed As Boolean)
        mbUserAbort = True
    End Sub

    Private Sub EnableCancel(ByVal bEnable As Boolean)

        If Not mbStatusEnabled Then Exit Sub

        'Enable/Disable Cancel button
        If mbUserStatus Then
            ' Only forwarded to the caller's delegate; the internal status form is not affected.
            mdelEnableCancel.Invoke(bEnable)
        End If

    End Sub

#End Region

#Region "Status Form Functions"

    Private Sub CheckStatusForm()
        If moStatusForm Is Nothing Then
            moStatusForm = New frmBatchDownload

            If IsWindowVisible(gnAppWindow) Then
                'center dialog. At this point form is not loaded but we know its size
                moStatusForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                CenterWindow(moStatusForm.Handle, gnAppWindow, False)
            Else
                'Default to center screen
                moStatusForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            End If

            moStatusForm.ProgressFileEnabled = False
            moStatusForm.SetCancelable(False)
            moStatusForm.SetCancelVisible(False)
            moStatusForm.Initialize(TL("OmniScan Cache"), AddressOf Abort)
            moStatusForm.Show()

            'Disable Application window
            If gnAppWindow.ToInt32() <> 0 Then
                ' The application window stays disabled until CloseStatusForm runs. Load, Create
                ' and SaveInternal call it in Finally.
                EnableWindow(gnAppWindow, False)
            End If

        End If

    End Sub

    Private Sub CloseStatusForm()

        If Not moStatusForm Is Nothing Then
            moStatusForm.Close()
            moStatusForm.Dispose()
            moStatusForm = Nothing

            'Enable Application window
            If gnAppWindow.ToInt32() <> 0 Then
                EnableWindow(gnAppWindow, True)
            End If
        End If

    End Sub

#End Region

#Region " Operations Supporting Capabilities (Startup Files) for L1-L3 and New Data Update Plans "

    ''' <summary>
    ''' True for a file older than CURRENT_VERSION, or one whose end date is behind the DB history
    ''' update. Without a DB connection, a current-version file is taken as up to date.
    ''' </summary>
    Private Function IsCacheFileCorrupted(ByVal tHeader As TypeOneFileHeader) As Boolean
        'Check only for New Release 
        If (tHeader.nVersion < CURRENT_VERSION) Then
            ' We must recreate the file because data and corrections cannot be guaranteed until the new
            ' code updates become functional in the update processes
            Return True
        Else
            If goDBCD Is Nothing Then Return False

            'With new code. Check file is lagging behind
            Return tHeader.dEndDate.Date < goDBCD.LastHistUpdateDate(msCountry, mnSymbolType).Date
        End If

    End Function

    ''' <summary>
    ''' Repairs run only with bars in memory. Any repair leads to a full rewrite through
    ''' SaveInternal.
    ''' </summary>
    Private Function FixCacheData(ByVal tHeader As TypeOneFileHeader, _
            ByVal atSymbols() As TypeHistoryInfo, ByVal nNumSymbols As Integer) As Boolean

        'Check if data is loaded
        If mbDataLoaded = False Then Return False

        Dim bFixed As Boolean

        'Check for version lesser than the current version - A few bad data have been detected due to several
        'bugs in the domain where renames and updates affected the cache file.

        If tHeader.nVersion < CURRENT_VERSION Then

            'Volume bar might be incorrect for symbols where the last complete bar = partial day.
            FixCacheVolumeLastBar()
            bFixed = True

        End If

        Dim dLastHistUpdateDate As Date = goDBCD.LastHistUpdateDate(msCountry, mnSymbolType)
        ' A file whose version or end date is behind gets DB updates merged in. A rewrite stamps
        ' CURRENT_VERSION, so the version-based repair does not repeat on the next load.
        If tHeader.nVersion < CURRENT_VERSION OrElse tHeader.dEndDate.Date < dLastHistUpdateDate.Date Then
            ' Old or outdated file. Load the DB updates
            Status(TL("OmniScan Cache File outdated. Updating it may take a few minutes..."))
            bFixed = bFixed Or LoadSavedData(atSymbols, nNumSymbols, True)

        End If

        If bFixed Then
            'Rebuild file
            SaveInternal()
        End If

        Return bFixed

    End Function

    Private Sub FixCacheVolumeLastBar()
        Dim oSymbol As COneFileSymbol, nStart As Integer, nBars As Integer
        For Each oSymbol In mListData.Values
            If oSymbol.mnNumBars > 1 Then
                ' Sets the last bar's volume from the ceiling of AverageArray over up to five bars
                ' before it. Example: with 10 bars the range starts at 4 and spans 5 bars (indices
                ' 4 to 8); with 4 bars it starts at 0 and spans 3. The last bar itself is never in
                ' the range.
                nStart = oSymbol.mnNumBars - 6
                If nStart < 0 Then
                    nStart = 0
                    nBars = oSymbol.mnNumBars - 1
                Else
                    nBars = 5
                End If

                oSymbol.mafVolume(oSymbol.mnNumBars - 1) = CSng(Math.Ceiling(AverageArray(oSymbol.mafVolume, nStart, nBars)))
            End If

        Next

    End Sub

    Public Function LoadSavedData() As Boolean

        If Not IsFullOmniScan() Then Return False

        'Make sure data is in memory
        If Not mbDataLoaded Then
            'Load the rest of the data from the file
            Load()
        End If

        'Get list from cache file of all symbols with one bar of data at least
        Dim atSymbols() As TypeHistoryInfo, nNumSymbols As Integer
        goDBCD.GetHistoryInfoSQL(msCountry, mnSymbolType, msListSQL, True, atSymbols, nNumSymbols)

        Return LoadSavedData(atSymbols, nNumSymbols, False)

    End Function

    Public Sub UpdateWithSavedData()

        If Not IsFullOmniScan() Then Exit Sub

        ' Reset in Finally so a failure does not leave Load skipping the DB sync.
        mbUpdInProgress = True
        Try
            If goOneHistoryFile.LoadSavedData() Then
                'Rewrite the file
                goOneHistoryFile.Save()
            End If

        Finally
            mbUpdInProgress = False
        End Try


    End Sub

    ''' <summary>
    ''' bDBUpdatesOnly selects DB update files instead of saved history and turns on the split scan.
    ''' </summary>
    Private Function LoadSavedData(ByVal atSymbols() As TypeHistoryInfo, _
       ByVal nNumSymbols As Integer, ByVal bDBUpdatesOnly As Boolean) As Boolean

        If Not IsFullOmniScan() Then Return False

        'LoadSavedData
        ' - Add any missing symbols, mark data and record info as off
        ' - Load DB Updates for all symbols and check for any new data

        Status(TL("Updating OmniScan Cache File with the latest data..."))

        Dim oSymbol As COneFileSymbol
        Dim i As Integer, bExists As Boolean
        Dim dOldEndDate As Date, bCheckEndDate As Boolean
        Dim bLoaded As Boolean, bRet As Boolean

        Dim atPatchBars(1) As TypeBar, nIndex As Integer

        For i = 0 To nNumSymbols - 1

            oSymbol = CType(mListData(atSymbols(i).tSymbol.sSymbol.ToUpper()), COneFileSymbol)
            If oSymbol Is Nothing Then

                'New symbol handle here
                oSymbol = New COneFileSymbol(atSymbols(i).tSymbol)
                bExists = False

            Else
                bExists = True

            End If

            If oSymbol.mnNumBars > 0 Then
                'Save old end date to check if there is new data
                dOldEndDate = oSymbol.madDate(oSymbol.mnNumBars - 1)
                ' The old last date is saved before loading, because AppendBars replaces
                ' everything from the first update date onward.
                bCheckEndDate = bDBUpdatesOnly

            Else
                'No new data can be captured. Just load what is there regardless of DBUpdates Only
                bCheckEndDate = False

            End If

            'Load Current Data
            If bDBUpdatesOnly Then
                bLoaded = oSymbol.LoadDBUpdatesData(mnMaxNumBars)

            Else
                bLoaded = oSymbol.LoadSavedData(mnMaxNumBars)

            End If

            If bLoaded Then

                bRet = True

                If bCheckEndDate Then
                    ' Check if there is one day worth of Data. By the same logic we will be adding
                    ' only one day worth of data
                    nIndex = Array.BinarySearch(oSymbol.madDate, dOldEndDate)
                    If nIndex >= 0 AndAlso nIndex + 1 < oSymbol.mnNumBars Then
                        'Prepare bars to scan. First Bar
                        atPatchBars(0).dDate = oSymbol.madDate(nIndex)
                        atPatchBars(0).tQuote.SetQuote(oSymbol.mafOpen(nIndex), oSymbol.mafHigh(nIndex), oSymbol.mafLow(nIndex), oSymbol.mafClose(nIndex), oSymbol.mafVolume(nIndex))

                        'Second Bar
                        atPatchBars(1).dDate = oSymbol.madDate(nIndex + 1)
                        ' Only the old last bar and the bar after it are scanned, in both
                        ' directions with a 0.2 threshold. A hit reloads the symbol from the DB.
                        If atPatchBars(1).dDate > atPatchBars(0).dDate Then

                            'We have new data. Now scan for a split
                            atPatchBars(1).tQuote.SetQuote(oSymbol.mafOpen(nIndex + 1), _
                                oSymbol.mafHigh(nIndex + 1), oSymbol.mafLow(nIndex + 1), _
                                oSymbol.mafClose(nIndex + 1), oSymbol.mafVolume(nIndex + 1))

                            'First scan for a reverse split in the historical bars (much more details), then scan forward start
                            If ScanForSplit(atPatchBars, False, Nothing, Nothing, Nothing, 0.2F) OrElse _
                               ScanForSplit(atPatchBars, True, Nothing, Nothing, Nothing, 0.2F) Then

                                ' Split found. Reload the symbol data from the database
                                oSymbol.LoadDBCDData(mnMaxNumBars)

                            End If
                        End If

                    End If

                End If

                'Add symbol
                If Not bExists Then
                    ' A new symbol joins the list only when something was loaded for it.
                    mListData.Add(atSymbols(i).tSymbol.sSymbol.ToUpper, oSymbol)
                End If

            End If

            If i Mod 100 = 0 Then
                'Update Progress
                Progress(CInt((i / nNumSymbols) * 100))
                System.Windows.Forms.Application.DoEvents()
            End If

        Next

        'Set the last update date
        mbDBUpdLoaded = True
        ' bRet is True when at least one symbol received data.
        mbDBUpdExists = bRet

        'Close the progress window
        CloseStatusForm()

        'Return True
        Return bRet

    End Function

    Public Sub SetFileVersionCurrent()

        Dim oStream As System.IO.Stream

        If Not System.IO.File.Exists(msFileName) Then Exit Sub

        'Update Binary File at the beginning 
        oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
        Dim oBinReader As System.IO.BinaryReader = New System.IO.BinaryReader(oStream)

        Dim oBinWriter As System.IO.BinaryWriter = Nothing

        Dim tHeader As TypeOneFileHeader

        Try
            'Read the header and update the version
            tHeader.FromBinary(oBinReader)
            ' Only the version field changes and the data is not converted. After this, the
            ' version-based checks in FixCacheData and IsCacheFileCorrupted no longer fire for
            ' this file.
            If tHeader.nVersion <> CURRENT_VERSION Then
                tHeader.nVersion = CURRENT_VERSION
                oBinWriter = New System.IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)
                oBinWriter.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
                tHeader.ToBinary(oBinWriter)
            End If

        Finally
            If oBinWriter IsNot Nothing Then oBinWriter.Close()
            oBinReader.Close()
            oStream.Close()

        End Try

    End Sub

    'Method: SetFileCorruptedFlag
    'Purpose: Set mark for the internal file to rebuild the whole file on next use due to possible data corruption
    Public Sub SetFileCorruptedFlag(ByVal nCorrupted As enuCorruptedData)

        Dim oStream As System.IO.Stream

        If Not System.IO.File.Exists(msFileName) Then Exit Sub

        'Update Binary File at the beginning 
        oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
        Dim oBinReader As System.IO.BinaryReader = New System.IO.BinaryReader(oStream)

        Dim oBinWriter As System.IO.BinaryWriter = Nothing

        Dim tHeader As TypeOneFileHeader

        Try
            'Read the header and update the corrupted flag
            tHeader.FromBinary(oBinReader)
            ' The header is rewritten in place only when the flag differs; nothing else in the
            ' file changes.
            If tHeader.nCorrupted <> nCorrupted Then
                tHeader.nCorrupted = nCorrupted
                oBinWriter = New System.IO.BinaryWriter(oStream, System.Text.Encoding.ASCII)
                oBinWriter.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
                tHeader.ToBinary(oBinWriter)
            End If

        Finally
            If oBinWriter IsNot Nothing Then oBinWriter.Close()
            oBinReader.Close()
            oStream.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Returns enuNotCorrupted whenever a comparison would not be meaningful. sDescription is set
    ''' only when corruption is reported.
    ''' </summary>
    Public Function CheckSymbolData(ByVal dCDDate As Date, ByVal tSymbol As TypeSymbol, ByVal nNumBars As Integer, ByVal adDate() As Date, _
            ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
            ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByRef sDescription As String) As enuCorruptedData

        'Check if data is loaded. It cannot be running at less than half sync
        If Not mbFileLoaded Then Return enuCorruptedData.enuNotCorrupted

        ' Other types are not in this cache. The two date checks below skip the compare when
        ' either side's last bar compares below gdStocksLastCompleteDate, since a side that has
        ' not caught up would mismatch on the newest bars.
        If tSymbol.nType <> mnSymbolType Then Return enuCorruptedData.enuNotCorrupted

        'Don't check for corruption if data has been already downloaded for current symbols for the current Cache
        If nNumBars > 0 AndAlso CompareDates(adDate(nNumBars - 1).Date, gdStocksLastCompleteDate) < 0 Then Return enuCorruptedData.enuNotCorrupted

        'Check symbol exists first
        Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
        If oSymbol Is Nothing Then
            If nNumBars <> 0 Then
                'Symbol not found and we got price data. Mark as corrupted
                sDescription = "Symbol not found in the cache file."
                Return enuCorruptedData.enuEntireData
            Else
                'Nothing found in DB and we have no data. We are cool.
                Return enuCorruptedData.enuNotCorrupted
            End If
        End If

        'Now Check if data was Updated before doing the compare
        If oSymbol.mnNumBars > 0 AndAlso CompareDates(oSymbol.madDate(oSymbol.mnNumBars - 1).Date, gdStocksLastCompleteDate) < 0 Then
            Return enuCorruptedData.enuNotCorrupted
        End If

        Return oSymbol.CheckData(dCDDate, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, sDescription)

    End Function

    Public Sub CheckFixSymbolData(ByVal tSymbol As TypeSymbol, ByVal nNumBars As Integer, ByVal adDate() As Date, _
            ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, _
            ByVal afVolume() As Single, ByVal afOpenInt() As Single)

        If nNumBars > 0 Then
            'Only check if the symbol is not recorded updated in the Database.
            Dim dLastUpdate As Date = goDBCD.LastUpdatedDate(tSymbol.sCountry, tSymbol.nType)
            ' A symbol whose DB data ends more than 7 days before the last update date is not
            ' checked.
            If dLastUpdate.Subtract(adDate(nNumBars - 1)).Days > 7 Then
                Exit Sub
            End If
        End If

        Dim nCorrupted As enuCorruptedData
        Dim sDescription As String
        nCorrupted = CheckSymbolData(goDBCD.LastCompleteDate(tSymbol.sCountry, tSymbol.nType).Date, _
                tSymbol, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, _
                sDescription)

        If nCorrupted <> enuCorruptedData.enuNotCorrupted Then
            goDBCD.SetSymbolCacheCorrupted(tSymbol, nCorrupted, sDescription)

            'We only get the saved data in the database since the DB cache has been erased and will not load the 
            ' cached data with the bogus _err file being renamed. We just include whatever database has from being erased
            ' onwards. 
            'As the data is saved to the database the real correct or more up to date data can be re-captured
            'by the CD update or the real time VSE/external update processes.

            Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
            If Not oSymbol Is Nothing Then
                Dim atBars() As TypeBar
                'Use the number of bars passed in and not mnNumBars.
                ConvertArraysToBars(adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumBars, atBars)
                ' Only the memory copy is overwritten with the DB arrays. It reaches disk with the
                ' next save or in-place write.
                oSymbol.UpdateData(atBars, nNumBars, mnMaxNumBars, True)
            End If
        End If
    End Sub

    'Method: CheckSymbolBar
    'Purpose: Check if the data in memory contain the bar passed in the parameter
    Public Function CheckSymbolBar(ByVal tSymbol As TypeSymbol, ByVal tBar As TypeBar) As Boolean

        'Check if file is loaded. If it is not, something is fishy here
        If Not mbFileLoaded Then
            ' With nothing to compare, True is returned. False only comes from a cached symbol
            ' that lacks the bar or holds other prices.
            Return True
        End If

        'Check symbol exists first and call the symbol to check the bar
        Dim oSymbol As COneFileSymbol = CType(mListData(tSymbol.sSymbol.ToUpper), COneFileSymbol)
        If oSymbol Is Nothing Then
            Return True
        End If

        'Check if symbol contains bar
        Return oSymbol.CheckBar(tBar)

    End Function

    Private Sub DeleteCacheCorrectionFiles()

        ' Correction files for this country and type are removed only once they are part of the
        ' saved file.
        If Not goDBUpdates Is Nothing Then
            goDBUpdates.DeleteFiles(msCountry, mnSymbolType, enuFileType.enuCacheCorrections)
        End If

    End Sub

    'Method: CheckFileHeader
    'Purpose: Check the cache file holds the right header
    Private Sub CheckFileHeader()

        If Not System.IO.File.Exists(msFileName) Then Exit Sub

        Dim oBinReader As System.IO.BinaryReader
        Dim oStream As System.IO.Stream
        oStream = New System.IO.FileStream(msFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)

        oBinReader = New System.IO.BinaryReader(oStream)

        Dim tHeader As TypeOneFileHeader
        Try
            tHeader.FromBinary(oBinReader)

            'Close stream
            oBinReader.Close()

            'Rename cache file if inconsistent
            If tHeader.nMaxNumBars <> mnMaxNumBars Then

                'Unload symbols' data if loaded
                Unload()

                ' The data slot size depends on nMaxNumBars, so a file written with another value
                ' cannot be read with the current offsets or updated in place. The file is moved
                ' aside to _bak. A later CheckFile then recreates the cache, because the file no
                ' longer exists.
                Dim sInconsitentDataFileName As String = msFileName & "_bak"

                'We must update file. Rename with _bak, re-create and back into Dalriza.ini
                RenameFile(msFileName, sInconsitentDataFileName, 5)
            End If

        Catch oEx As System.Exception

            'Close stream
            oBinReader.Close()

            'Rename file to keep original
            Dim sCorruptedFile As String = msFileName & "_err"
            RenameFile(msFileName, sCorruptedFile, 5)

            'Throw an ApplicationException
            Throw New ApplicationException(oEx.Message, oEx)

        End Try

    End Sub

#End Region

#Region "Class: COneFileSymbol"

    Private Class COneFileSymbol
        Implements System.IDisposable

        ''' <summary>
        ''' Field widths of the symbol record. Changing any of them changes SymbolSize and every
        ''' offset in existing files.
        ''' </summary>
        Private Const SYM_LEN As Integer = 12
        Private Const COUNTRY_LEN As Integer = 2
        Private Const EXCHANGE_LEN As Integer = 16

        'Symbol Fields
        Public mtSymbol As TypeSymbol
        Public mlSymbolOffset As Long
        Public mnBarsOffset As Integer, madDate() As Date
        'Bar Fields
        Public mafOpen() As Single, mafHigh() As Single, mafLow() As Single, mafClose() As Single
        Public mafVolume() As Single, mnNumBars As Integer 'Data Array

        Public Sub New(ByVal oBin As System.IO.BinaryReader)

            FromBinary(oBin)

        End Sub

        Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)

            mtSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)
            mlSymbolOffset = 0 'Mark it as not set

        End Sub

        Public Sub New(ByVal tSymbol As TypeSymbol)

            mtSymbol = tSymbol
            mlSymbolOffset = 0 'Mark it as not set

        End Sub

        Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

            ' The record offset is taken from the stream position, so the caller must seek to the
            ' record first.
            mlSymbolOffset = oBin.BaseStream.Position

            ' Fixed widths of 12, 2 and 16 characters, padded with spaces. Trailing spaces are
            ' trimmed and names upper-cased so they match the list keys.
            mtSymbol.sSymbol = New String(oBin.ReadChars(SYM_LEN)).TrimEnd(TRIM_CHAR).ToUpper
            mtSymbol.sCountry = New String(oBin.ReadChars(COUNTRY_LEN)).TrimEnd(TRIM_CHAR).ToUpper
            mtSymbol.sExchange = New String(oBin.ReadChars(EXCHANGE_LEN)).TrimEnd(TRIM_CHAR).ToUpper
            mtSymbol.nType = CType(oBin.ReadByte, enuSymbolType)

            mnBarsOffset = oBin.ReadInt32

        End Sub

        Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)

            mlSymbolOffset = oBin.BaseStream.Position
            ' PadRight does not truncate. A value longer than its width would push the following
            ' fields and break the 35-byte record. One byte per character also depends on the
            ' writer using ASCII.
            oBin.Write(mtSymbol.sSymbol.PadRight(SYM_LEN).ToCharArray())
            oBin.Write(mtSymbol.sCountry.PadRight(COUNTRY_LEN).ToCharArray())
            oBin.Write(mtSymbol.sExchange.PadRight(EXCHANGE_LEN).ToCharArray())
            oBin.Write(CByte(mtSymbol.nType))
            oBin.Write(mnBarsOffset)

        End Sub

        ''' <summary>
        ''' All-zero bars are dropped on both paths.
        ''' </summary>
        Public Sub AppendBars(ByVal atBars() As TypeBar, ByVal nNumBars As Integer)

            Dim nIndex As Integer, i As Integer
            If mnNumBars = 0 Then 'No old data
                AllocateData(nNumBars, False)

                For i = 0 To nNumBars - 1
                    'Allow only valid quotes in the file
                    If atBars(i).tQuote.fOpen <> 0 OrElse atBars(i).tQuote.fHigh <> 0 _
                        OrElse atBars(i).tQuote.fLow <> 0 OrElse atBars(i).tQuote.fClose <> 0 _
                        OrElse atBars(i).tQuote.fVolume <> 0 Then

                        madDate(mnNumBars) = atBars(i).dDate
                        mafOpen(mnNumBars) = atBars(i).tQuote.fOpen
                        mafHigh(mnNumBars) = atBars(i).tQuote.fHigh
                        mafLow(mnNumBars) = atBars(i).tQuote.fLow
                        mafClose(mnNumBars) = atBars(i).tQuote.fClose
                        mafVolume(mnNumBars) = atBars(i).tQuote.fVolume
                        mnNumBars += 1
                    End If
                Next i
            Else 'Append area already contains old data

                'Check if there is any gap between the first bar of atBars to append and the last bar already stored
                nIndex = Array.BinarySearch(madDate, 0, mnNumBars, atBars(0).dDate)

                If nIndex < 0 Then
                    'Not found. Use the complement to get the correct
                    '   branch of the bitwise complement
                    nIndex = Not nIndex
                    ' If the new data starts before every cached bar there is no overlap point,
                    ' and the call leaves the symbol unchanged.
                    If nIndex <= 0 Then
                        Exit Sub
                    End If
                End If

                ' After this the arrays can be longer than mnNumBars. Everywhere in this class
                ' mnNumBars, not the array length, is the bar count.
                mnNumBars = nIndex
                AllocateData(nIndex + nNumBars, True)

                For i = 0 To nNumBars - 1

                    'Allow only valid quotes in the file
                    If atBars(i).tQuote.fOpen <> 0 OrElse atBars(i).tQuote.fHigh <> 0 _
                        OrElse atBars(i).tQuote.fLow <> 0 OrElse atBars(i).tQuote.fClose <> 0 _
                        OrElse atBars(i).tQuote.fVolume <> 0 Then

                        madDate(mnNumBars) = atBars(i).dDate
                        mafOpen(mnNumBars) = atBars(i).tQuote.fOpen
                        mafHigh(mnNumBars) = atBars(i).tQuote.fHigh
                        mafLow(mnNumBars) = atBars(i).tQuote.fLow
                        mafClose(mnNumBars) = atBars(i).tQuote.fClose
                        mafVolume(mnNumBars) = atBars(i).tQuote.fVolume
                        mnNumBars += 1
                    End If
                Next i

            End If

        End Sub

        ''' <summary>
        ''' bOverwriteAll replaces the whole history with atBars. Otherwise each bar replaces the
        ''' cached bar with the same date or is inserted in date order. Returns False when no bar
        ''' was applied.
        ''' </summary>
        Public Function UpdateData(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, _
                ByVal nMaxNumBars As Integer, ByVal bOverwriteAll As Boolean) As Boolean

            Dim nIndex As Integer

            If bOverwriteAll Then

                'Update the whole cache file with whatever given
                mnNumBars = 0
                AppendBars(atBars, nNumBars)

                'Data has been updated
                UpdateData = True

            Else

                ' Calculate the lowest date to update
                Dim nLow As Integer = 0
                ' Only the newest nMaxNumBars input bars are applied. Example: 300 bars with a
                ' limit of 250 start at index 50.
                If nNumBars > nMaxNumBars Then nLow = nNumBars - nMaxNumBars

                'Do the update of cache file with what was given
                For i As Integer = nLow To nNumBars - 1

                    'Search last bar with same date if found udpate it
                    nIndex = Array.BinarySearch(madDate, 0, mnNumBars, atBars(i).dDate)

                    If nIndex < 0 Then
                        'Not found. Use the complement to get the correct
                        '   branch of the bitwise complement
                        nIndex = Not nIndex
                        ' Not found: the bar is inserted at its sorted position by growing each
                        ' array by one. Arrays longer than mnNumBars + 1 are cut to that length,
                        ' which loses only unused slots. Array.Copy handles the overlapping shift.
                        If nIndex < 0 Then nIndex = 0

                        'Adjust arrays (one by one since LookBack usually under 20 bars)
                        ReDim Preserve madDate(mnNumBars)
                        ReDim Preserve mafOpen(mnNumBars)
                        ReDim Preserve mafHigh(mnNumBars)
                        ReDim Preserve mafLow(mnNumBars)
                        ReDim Preserve mafClose(mnNumBars)
                        ReDim Preserve mafVolume(mnNumBars)

                        'Copy one space to insert new bar
                        Array.Copy(madDate, nIndex, madDate, nIndex + 1, mnNumBars - nIndex)
                        Array.Copy(mafOpen, nIndex, mafOpen, nIndex + 1, mnNumBars - nIndex)
                        Array.Copy(mafHigh, nIndex, mafHigh, nIndex + 1, mnNumBars - nIndex)
                        Array.Copy(mafLow, nIndex, mafLow, nIndex + 1, mnNumBars - nIndex)
                        Array.Copy(mafClose, nIndex, mafClose, nIndex + 1, mnNumBars - nIndex)
                        Array.Copy(mafVolume, nIndex, mafVolume, nIndex + 1, mnNumBars - nIndex)

                        madDate(nIndex) = atBars(i).dDate
                        mnNumBars += 1

                    End If

                    'Update/Copy new data to history
                    mafOpen(nIndex) = atBars(i).tQuote.fOpen
                    mafHigh(nIndex) = atBars(i).tQuote.fHigh
                    mafLow(nIndex) = atBars(i).tQuote.fLow
                    mafClose(nIndex) = atBars(i).tQuote.fClose
                    mafVolume(nIndex) = atBars(i).tQuote.fVolume

                    'Data has been updated
                    UpdateData = True

                Next i

            End If

            'Adjust to the max number of bars of the file
            SetMaxNumBars(nMaxNumBars)

        End Function

        Public Sub SetMaxNumBars(ByVal nMaxNumBars As Integer)

            'Cut down to MaxNumBars 
            If mnNumBars > nMaxNumBars Then
                ' Keeps the newest bars. Example: 260 bars with a limit of 250 move indices 10 to
                ' 259 down to 0 to 249. A limit of 0 leaves empty arrays.
                Dim nLow As Integer = mnNumBars - nMaxNumBars
                mnNumBars = nMaxNumBars

                Array.Copy(madDate, nLow, madDate, 0, mnNumBars)
                Array.Copy(mafOpen, nLow, mafOpen, 0, mnNumBars)
                Array.Copy(mafHigh, nLow, mafHigh, 0, mnNumBars)
                Array.Copy(mafLow, nLow, mafLow, 0, mnNumBars)
                Array.Copy(mafClose, nLow, mafClose, 0, mnNumBars)
                Array.Copy(mafVolume, nLow, mafVolume, 0, mnNumBars)

                ReDim Preserve madDate(mnNumBars - 1), mafOpen(mnNumBars - 1), mafHigh(mnNumBars - 1), _
                    mafLow(mnNumBars - 1), mafClose(mnNumBars - 1), mafVolume(mnNumBars - 1)

            End If
        End Sub

        'Method: ApplySplit - Service to apply a manual split (Currency Conversion)
        Public Function ApplySplit(ByVal oSplit As CSymbolSplit) As Boolean

            If mnNumBars = 0 Then Return False

            Dim i As Integer, bAdjusted As Boolean

            'Apply Splits
            For i = 0 To oSplit.nNumSplits - 1
                ' Or is used instead of OrElse so every split is applied. A negative result from
                ' AdjustForSplit is what counts as adjusted here.
                bAdjusted = bAdjusted Or (AdjustForSplit(madDate, mafOpen, mafHigh, mafLow, _
                                            mafClose, mafVolume, mnNumBars, _
                                            oSplit.atSplits(i).dDate, oSplit.atSplits(i).fRatio, _
                                            False, False) < 0)
            Next

            'Return True if adjusted
            Return bAdjusted

        End Function

        Public Sub ReadBars(ByVal oBin As System.IO.BinaryReader)

            oBin.BaseStream.Seek(mnBarsOffset, IO.SeekOrigin.Begin)

            'Read and Allocate proper memory to hold all incoming new data
            Dim i As Integer, nNumBars As Integer = oBin.ReadInt32
            AllocateData(nNumBars, False)

            For i = 0 To nNumBars - 1
                madDate(mnNumBars) = Date.FromOADate(oBin.ReadDouble)
                mafOpen(mnNumBars) = oBin.ReadSingle
                mafHigh(mnNumBars) = oBin.ReadSingle
                mafLow(mnNumBars) = oBin.ReadSingle
                mafClose(mnNumBars) = oBin.ReadSingle
                mafVolume(mnNumBars) = oBin.ReadSingle

                'Add bar only if not empty
                If mafOpen(mnNumBars) <> 0 OrElse mafHigh(mnNumBars) <> 0 _
                    OrElse mafLow(mnNumBars) <> 0 OrElse mafClose(mnNumBars) <> 0 _
                    OrElse mafVolume(mnNumBars) <> 0 Then

                    ' A bar with the same date as the one before it is not counted, so the next
                    ' read overwrites its slot and the first bar of that date is kept. An all-zero
                    ' bar is dropped the same way.
                    If mnNumBars = 0 OrElse madDate(mnNumBars) <> madDate(mnNumBars - 1) Then
                        mnNumBars += 1
                    End If
                End If
            Next

        End Sub

        Public Sub WriteBars(ByVal oBin As System.IO.BinaryWriter, ByVal nMaxNumBars As Integer)

            Dim nLow As Integer, nHigh As Integer
            If mnNumBars > nMaxNumBars Then
                ' Writes at most nMaxNumBars bars, the newest ones, so the slot reserved by
                ' DataSize(nMaxNumBars) is never overrun. The count written is the number of bars
                ' that follow it.
                nLow = mnNumBars - nMaxNumBars
                nHigh = nMaxNumBars
            Else
                nLow = 0
                nHigh = mnNumBars
            End If

            'Write Data
            oBin.Write(nHigh)
            For i As Integer = nLow To nLow + nHigh - 1
                oBin.Write(madDate(i).ToOADate)
                oBin.Write(mafOpen(i))
                oBin.Write(mafHigh(i))
                oBin.Write(mafLow(i))
                oBin.Write(mafClose(i))
                oBin.Write(mafVolume(i))
            Next

        End Sub

        'Service to load incremental data from DBCD and repair data if anything is missing
        Public Sub LoadCachedData(ByVal dMinDate As Date, ByVal dEndDate As Date)

            'Load Cached history - ALL THE DATA ARCHIVED
            Dim tBars() As TypeBar, nNumBars As Integer
            ' Archived bars are requested with no bar limit and appended. Splits are applied next,
            ' then both correction passes, in this order. The count is capped only when written.
            If LoadCachedHistory(mtSymbol, dEndDate, Integer.MaxValue, tBars, nNumBars) Then
                AppendBars(tBars, nNumBars)
            End If

            'Fix any missing splits
            ApplySplits(mtSymbol, mnNumBars, madDate, mafOpen, mafHigh, mafLow, mafClose, mafVolume)

            'Apply corrections to cached symbols
            ApplyCorrections(mtSymbol, False, dMinDate, mnNumBars, madDate, mafOpen, _
                        mafHigh, mafLow, mafClose, mafVolume, Nothing)

            'Apply OmniScan Corporate Actions if configured
            ApplyCorrections(mtSymbol, True, dMinDate, mnNumBars, madDate, mafOpen, _
                        mafHigh, mafLow, mafClose, mafVolume, Nothing)
        End Sub

        'Service to fully load Symbol Cached data
        Public Sub LoadAllData(ByVal nMaxNumBars As Integer)

            'Load Cached history - ALL THE DATA ARCHIVED
            Dim tBars() As TypeBar, nNumBars As Integer
            If modDataGlobal.LoadHistory(mtSymbol, Date.MaxValue, nMaxNumBars, tBars, nNumBars) Then
                AppendBars(tBars, nNumBars)
            End If

        End Sub

        ''' <summary>
        ''' Unlike LoadDBUpdatesData and LoadDBCDData, this does not trim to nMaxNumBars.
        ''' </summary>
        Public Function LoadSavedData(ByVal nMaxNumBars As Integer) As Boolean

            Dim atBars() As TypeBar, nNumBars As Integer
            If Not LoadSavedHistoryEx(mtSymbol, nMaxNumBars, False, atBars, nNumBars) Then
                'No new data. Add new symbol with enough data and mark the offset to add data when writing
                Return False
            End If

            'Add updated data
            AppendBars(atBars, nNumBars)

            Return True

        End Function

        Public Function LoadDBUpdatesData(ByVal nMaxNumBars As Integer) As Boolean

            Dim atBars() As TypeBar, nNumBars As Integer
            If Not goDBUpdates.LoadHistory(mtSymbol, atBars, nNumBars) Then
                'No new data. Add new symbol with enough data and mark the offset to add data when writing
                Return False
            End If

            'Add updated data
            AppendBars(atBars, nNumBars)

            'Set Max Num Bars Allowed
            SetMaxNumBars(nMaxNumBars)

            Return True

        End Function

        Public Function LoadDBCDData(ByVal nMaxNumBars As Integer) As Boolean

            Dim atBars() As TypeBar, nNumBars As Integer
            If Not goDBCD.LoadHistory(mtSymbol, atBars, nNumBars) Then
                'No new data. Add new symbol with enough data and mark the offset to add data when writing
                Return False
            End If

            'Add updated data
            AppendBars(atBars, nNumBars)

            'Set Max Num Bars Allowed
            SetMaxNumBars(nMaxNumBars)

            Return True

        End Function

        'Returns a part of the data in memory to optimize renaming, appending etc...
        Public Function GetPartialData(ByVal dEndDate As Date, ByVal nNumBarsToLoad As Integer, _
                ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, _
                ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single) As Integer

            ' Finds the last bar on or before dEndDate and returns up to nNumBarsToLoad bars
            ' ending there. Example: with 10 bars, dEndDate matching index 7 and 5 bars requested,
            ' indices 3 to 7 are copied. With 20 requested, the start clamps to 0 and 8 bars are
            ' returned.
            Dim nEndOffset As Integer = Array.BinarySearch(madDate, 0, mnNumBars, dEndDate)

            If nEndOffset < 0 Then
                nEndOffset = Not nEndOffset
                ' Every bar is after dEndDate, so no bar qualifies and 0 is returned.
                If nEndOffset <= 0 Then Return 0
                nEndOffset -= 1
            End If

            Dim nStartOffset As Integer

            If nNumBarsToLoad <> Integer.MaxValue Then
                nStartOffset = nEndOffset - nNumBarsToLoad + 1
                If nStartOffset < 0 Then
                    nStartOffset = 0
                    nNumBarsToLoad = nEndOffset + 1
                End If
            Else
                ' Integer.MaxValue with an end date at or after the last bar returns the internal
                ' arrays themselves, shared the same way as in LoadHistory.
                If nEndOffset + 1 >= mnNumBars Then
                    'Return History from memory directly
                    adDate = madDate
                    afOpen = mafOpen
                    afHigh = mafHigh
                    afLow = mafLow
                    afClose = mafClose
                    afVolume = mafVolume
                    Return mnNumBars
                End If
                nStartOffset = 0
                nNumBarsToLoad = mnNumBars
            End If

            'Create new arrays
            ReDim adDate(nNumBarsToLoad - 1)
            ReDim afOpen(nNumBarsToLoad - 1)
            ReDim afHigh(nNumBarsToLoad - 1)
            ReDim afLow(nNumBarsToLoad - 1)
            ReDim afClose(nNumBarsToLoad - 1)
            ReDim afVolume(nNumBarsToLoad - 1)

            'Copy data to arrays
            Array.Copy(madDate, nStartOffset, adDate, 0, nNumBarsToLoad)
            Array.Copy(mafOpen, nStartOffset, afOpen, 0, nNumBarsToLoad)
            Array.Copy(mafHigh, nStartOffset, afHigh, 0, nNumBarsToLoad)
            Array.Copy(mafLow, nStartOffset, afLow, 0, nNumBarsToLoad)
            Array.Copy(mafClose, nStartOffset, afClose, 0, nNumBarsToLoad)
            Array.Copy(mafVolume, nStartOffset, afVolume, 0, nNumBarsToLoad)

            Return nNumBarsToLoad

        End Function

        Public Function CheckData(ByVal dCDDate As Date, ByVal nNumBars As Integer, _
                ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, _
                ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, _
                ByVal afOpenInt() As Single, ByRef sDescription As String) As enuCorruptedData

            'Check if amount of data is consistent
            If nNumBars = 0 Xor mnNumBars = 0 Then
                ' Exactly one empty side counts as the whole symbol corrupted. Both sides empty
                ' falls through and returns not corrupted.
                sDescription = String.Format("Amount of data mismatch: DB={0}, Cache={1}", nNumBars, mnNumBars)
                Return enuCorruptedData.enuEntireData
            End If

            Dim i As Integer, j As Integer, bMismatch As Boolean, bDateMismatch As Boolean

            'Set reading pointers positions for overlapping data
            i = mnNumBars - 1
            ' The comparison walks back from the newest bar on each side and stops when either
            ' side runs out, so extra older bars on one side are not a mismatch.
            j = nNumBars - 1

            'Compare data
            Do While (i >= 0) And (j >= 0)

                'Check if there is data present or not
                Dim bOK As Boolean = True

                'Skip blank bars in internal cache file. No need to update file unless it has data.
                If mafOpen(i) = 0 AndAlso mafHigh(i) = 0 AndAlso mafLow(i) = 0 AndAlso mafClose(i) = 0 _
                    AndAlso mafVolume(i) = 0 Then
                    'No need to correct symbol file unless data is missing
                    i = i - 1
                    ' A blank bar on either side only moves that side's pointer. The dates of the
                    ' remaining bars must then line up one to one.
                    bOK = False
                End If

                'Skip blank bars in the database data
                If afOpen(j) = 0 AndAlso afHigh(j) = 0 AndAlso afLow(j) = 0 AndAlso afClose(j) = 0 _
                    AndAlso afVolume(j) = 0 Then
                    'No need to correct symbol file unless data is missing
                    j = j - 1
                    bOK = False
                End If

                If bOK Then

                    'Check if dates are in sync
                    If CompareDates(madDate(i), adDate(j)) <> 0 Then

                        bMismatch = True
                        bDateMismatch = True
                        Exit Do

                    End If

                    'There is data on both sides for this date. Compare them.
                    If ComparePrices(mafOpen(i), afOpen(j)) <> 0 OrElse _
                       ComparePrices(mafHigh(i), afHigh(j)) <> 0 OrElse _
                       ComparePrices(mafLow(i), afLow(j)) <> 0 OrElse _
                       ComparePrices(mafClose(i), afClose(j)) <> 0 OrElse _
                       CompareSingles(mafVolume(i), afVolume(j), 1.0F) <> 0 Then

                        bMismatch = True
                        Exit Do

                    End If

                    'Move pointers down
                    i = i - 1
                    j = j - 1

                End If
            Loop

            If bMismatch Then
                If bDateMismatch Then
                    sDescription = String.Format("Dates doesn't match: Cache={0}, DB={1}", _
                    DateFormatToUS(madDate(i)), DateFormatToUS(adDate(j)))
                Else
                    sDescription = String.Format("{0}: Prices doesn't match: Cache={1};{2};{3};{4};{5}, DB={6};{7};{8};{9};{10}", _
                    DateFormatToUS(madDate(i)), mafOpen(i), mafHigh(i), mafLow(i), _
                    mafClose(i), mafVolume(i), afOpen(j), afHigh(j), afLow(j), _
                    afClose(j), afVolume(j))
                End If
                ' The mismatch is classed by the cache bar's date: on or before dCDDate gives
                ' enuHistoricalCDData, later gives enuDownloadedData.
                Return (IIf(madDate(i) <= dCDDate, enuCorruptedData.enuHistoricalCDData, enuCorruptedData.enuDownloadedData))
            Else
                Return enuCorruptedData.enuNotCorrupted
            End If

        End Function

        'Method: CheckBar
        'Purpose: Check the bar is present in the cache. If not, the interface will update the corrupted data table
        Public Function CheckBar(ByVal tBar As TypeBar) As Boolean

            'Check if data exists before checking the bar
            If mnNumBars = 0 Then Return False

            'Check if bar's date exists in the cache
            Dim nIndex As Integer = Array.BinarySearch(madDate, tBar.dDate)
            ' Only prices and volume are compared, with volume allowed to differ by up to 1.0.
            If nIndex < 0 Then Return False

            'Return comparison results. Don't check dates because they were not checked in the
            '   old version of SymbolIterator. After many year here both have the same date and
            '   there is no need to do a time consuming check.
            Return ComparePrices(mafOpen(nIndex), tBar.tQuote.fOpen) = 0 AndAlso _
                ComparePrices(mafHigh(nIndex), tBar.tQuote.fHigh) = 0 AndAlso _
                ComparePrices(mafLow(nIndex), tBar.tQuote.fLow) = 0 AndAlso _
                ComparePrices(mafClose(nIndex), tBar.tQuote.fClose) = 0 AndAlso _
                CompareSingles(mafVolume(nIndex), tBar.tQuote.fVolume, 1.0F) = 0

        End Function

        ''' <summary>
        ''' Compares last bar dates. A symbol without bars counts as older than any symbol with
        ''' bars, and two empty symbols are equal.
        ''' </summary>
        Public Function CompareLastDateTo(ByVal oSymbol As COneFileSymbol) As Integer
            'Check for no data case
            If oSymbol.mnNumBars = 0 And mnNumBars = 0 Then Return 0
            'Check for blank case
            If (mnNumBars = 0 And oSymbol.mnNumBars > 0) Then Return -1
            'Check for not blank and no blank case
            If (oSymbol.mnNumBars = 0 And mnNumBars > 0) Then Return 1

            'Compare normally
            Return madDate(mnNumBars - 1).CompareTo(oSymbol.madDate(oSymbol.mnNumBars - 1))
        End Function

        Public Shared Function SymbolSize() As Integer
            Dim bType As Byte, nBarsOffset As Integer
            ' 12 + 2 + 16 + 1 + 4 = 35 bytes per symbol record. This matches what ToBinary writes
            ' when every string fits its width.
            Return SYM_LEN + COUNTRY_LEN + EXCHANGE_LEN + Len(bType) + Len(nBarsOffset)
        End Function

        'Service to calculate the total size of data (including the number of bars)
        Public Shared Function DataSize(ByVal nNumBars As Integer) As Integer
            Dim tM As Integer
            ' A 4-byte bar count followed by nNumBars bars. WriteBars emits 28 bytes per bar (an
            ' 8-byte date and five 4-byte singles). TypeBar.Size has to give the same figure, or
            ' neighbouring data slots overlap.
            Return Len(tM) + nNumBars * TypeBar.Size(enuPriceType.enuOHLC)
        End Function

        Public Sub Dispose() Implements System.IDisposable.Dispose

            ' Only the bars are released. Symbol identity and file offsets stay, so the entry
            ' still maps to its slot.
            mnNumBars = 0
            madDate = Nothing
            mafOpen = Nothing
            mafHigh = Nothing
            mafLow = Nothing
            mafClose = Nothing
            mafVolume = Nothing

            GC.SuppressFinalize(Me)

        End Sub

        Private Sub AllocateData(ByVal nNumBars As Integer, ByVal bPreserve As Boolean)
            ' bPreserve keeps the existing values; otherwise the arrays are replaced with zeroed
            ' ones. A count of 0 gives empty arrays.
            If bPreserve Then
                'Copy current data
                ReDim Preserve madDate(nNumBars - 1)
                ReDim Preserve mafOpen(nNumBars - 1)
                ReDim Preserve mafHigh(nNumBars - 1)
                ReDim Preserve mafLow(nNumBars - 1)
                ReDim Preserve mafClose(nNumBars - 1)
                ReDim Preserve mafVolume(nNumBars - 1)

            Else
                'New buffer
                ReDim madDate(nNumBars - 1)
                ReDim mafOpen(nNumBars - 1)
                ReDim mafHigh(nNumBars - 1)
                ReDim mafLow(nNumBars - 1)
                ReDim mafClose(nNumBars - 1)
                ReDim mafVolume(nNumBars - 1)
            End If
        End Sub

    End Class

#End Region

End Class
