' Handles the maintenance side of the strategy manager: reading strategy information, cleaning and
' deleting stored orders and results, validating that each strategy's systems still exist, and
' finding, checking and compiling strategy files at load time. Work on results runs on the regular
' results database and, when the profile processes DSS, on the DSS results database too. Load goes
' from GetAllStrategyFilePaths to LoadVerifyCompileStrategy for each file, then to
' ValidateStrategySystems, which calls ValidateStrategy once per block. Validation shares
' msBadSystemNames, where ValidateStrategy writes one block's missing systems and
' ValidateStrategySystems gathers them for GetBadSystemNames.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports dao

Imports CallaRo
Imports CallaRo.modOTError
Imports PelviLix
Imports PelviLix.modUtility
Imports PelviLix.modUtilityMain
Imports PrilaVikStoreAPI
Imports CallaRo.modLocalize
Imports EvmeRen
Imports CALMEVIA.modGlobals

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager

#Region "Private Variables"
#End Region

    '*** Prerequisite: goDBEngine must be set before calling this function
    Private Sub GetStrategyInfo(ByVal sStrategyPath As String, ByRef tStrategyInfo As TypeStrategyRecord)
        Dim oTempStrategy As CStrategyBlockBase
        Dim oStrategyIni As CIni
        Dim oStrategyDB As Database
        Dim oTempStratagyADOConn As OleDbConnection

        Try
            If goDBEngine Is Nothing Then Exit Sub

            ' The name is filled in before anything can fail, so the record still carries the
            ' strategy name if the catch block runs.
            tStrategyInfo.sName = Path.GetFileNameWithoutExtension(sStrategyPath)
            oStrategyIni = New CIni(sStrategyPath, "Ini")
            ' When the INI already holds the strategy information, this whole block is skipped and
            ' the values are read straight from the INI.
            If CStrategyMain.HasStrategyInfo(oStrategyIni) = False Then
                oStrategyDB = goDBEngine.OpenDatabase(sStrategyPath)
                ' The OLE DB connection points at the file DAO opened, so both access paths work
                ' on the same strategy database while the settings load.
                oTempStratagyADOConn = New OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                        "Jet OLEDB:Engine Type=5;" & _
                                        "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                        "Jet OLEDB:Create System Database=False;" & _
                                        "Jet OLEDB:Database Locking Mode=1;" & _
                                        "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                        "Jet OLEDB:Encrypt Database=False;" & _
                                        "Jet OLEDB:Global Bulk Transactions=1;" & _
                                        "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                        "Jet OLEDB:Registry Path=;" & _
                                        "Jet OLEDB:SFP=False;" & _
                                        "Jet OLEDB:System database=;" & _
                                        "Extended Properties=;" & _
                                        "Mode=Share Deny None;" & _
                                        "Persist Security Info=False;" & _
                                        "Data Source=" & oStrategyDB.Name)

                oTempStratagyADOConn.Open()

                oTempStrategy = New CStrategyMain
                oTempStrategy.UniqueID = Path.GetFileNameWithoutExtension(sStrategyPath)
                ' Loading the full strategy into a throwaway CStrategyMain is what lets the
                ' missing information be worked out; results go to the profile's .otr file under
                ' the Results folder.
                oTempStrategy.LoadSettings(sStrategyPath, msProfilePath, UserAppPath & "\Results\" & msProfileName & ".otr", "", oStrategyDB, oTempStratagyADOConn)

                ' The OLE DB connection is closed and released before the save, so only DAO holds
                ' the file when SaveSettings writes to it.
                oTempStratagyADOConn.Close()
                oTempStratagyADOConn.Dispose()
                oTempStratagyADOConn = Nothing

                CVotingEngineLib.ForceGCShared()
                ' dbRefreshCache makes DAO write pending changes and reload its cache, so the save
                ' starts from the current file contents.
                goDBEngine.Idle(IdleEnum.dbRefreshCache)
                oTempStrategy.SaveSettings(sStrategyPath, False)
                DirectCast(oTempStrategy, CStrategyMain).Dispose()
                oStrategyDB.Close()
                oStrategyDB = Nothing
                oStrategyIni.Dispose()
                oStrategyIni = Nothing
                ' The INI object is rebuilt after the save so the reads below see the file as
                ' SaveSettings left it, not the state read before the load.
                oStrategyIni = New CIni(sStrategyPath, "Ini")
            End If
            CStrategyMain.GetStrategyInfo(oStrategyIni, tStrategyInfo.bMechanicalExits, tStrategyInfo.bNonOptimized, tStrategyInfo.bDynOptimized, tStrategyInfo.bUsesOptions)
            tStrategyInfo.sNotes = oStrategyIni.LoadData(CStrategyMain.INI_SECTION_STRATEGY_INFO, CStrategyMain.INI_ITEM_NOTES, "")

            oStrategyIni.Dispose()

        Catch e As Exception
            ' Errors are logged and flagged, not rethrown, so one bad strategy file leaves
            ' tStrategyInfo partly filled and the caller goes on.
            Log("GetStrategiesInfo failure - Strategy: " & Path.GetFileNameWithoutExtension(sStrategyPath) & ", Error: " & e.Message)
            SetErrorOccurred(True)
            If Not oTempStratagyADOConn Is Nothing Then oTempStratagyADOConn.Dispose()
            If Not oStrategyDB Is Nothing Then oStrategyDB.Close()
            If Not oStrategyIni Is Nothing Then oStrategyIni.Dispose()
        End Try
    End Sub

    Public Sub DeleteStrategyResults(ByVal sResultsPath As String, ByVal sStrategy As String) Implements IStrategyManager.DeleteStrategyResults
        CResultsMgr.DeleteAllResults(sResultsPath, sStrategy)
    End Sub

    ''' <summary>
    ''' The regular results database is cleaned first and the DSS one second, and only when the
    ''' profile processes DSS; each pass goes once through symbols and once through strategies.
    ''' </summary>
    Public Sub CleanupResultsDatabase(ByVal sProfileName As String, ByVal sProfileDBPath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean) Implements IStrategyManager.CleanupResultsDatabase
        ' * Enough to iterate once through strategies and once through symbols  
        ' * Deal with all the regular strategies first 
        CleanupResultsDatabaseInternal(sProfileName, sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList, moResultsMgr, goDBResults)

        If goProfile.ProcessDSS = True Then
            ' * Now deal with all the DSS strategies
            CleanupResultsDatabaseInternal(sProfileName, sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList, moResultsMgrDSS, goDBResultsDSS)
        End If
    End Sub

    ''' <summary>
    ''' Returns at once when the given results database is not open, so a missing DSS database is
    ''' skipped quietly.
    ''' </summary>
    Private Sub CleanupResultsDatabaseInternal(ByVal sProfileName As String, ByVal sProfileDBPath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean, ByVal oResultsMgr As CResultsMgr, ByVal oDBResults As Database)
        Dim oStrategy As CStrategyMain
        Dim oOrders As COrders

        If oDBResults Is Nothing Then Exit Sub
        oOrders = New COrders(oDBResults)
        oOrders.InitializeDB("", "")

        Try
            ' * Comprehensively cleanup the results db             
            ' *** symbol table and all associated tables cleanup
            If sKeepFilter.Length = 0 Then
                oOrders.DeleteSymbolsNotInFL(sProfileDBPath)
            Else
                oOrders.DeleteSymbolsByFilter(sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList)
            End If

            ' The shared orders table is cleaned after the symbol deletes so that rows left
            ' pointing at removed symbols are gone as well.
            oOrders.CleanupTable("")

            ' *** strategy and all associated tables cleanup
            For Each oStrategy In mcolStrategies.Values
                ' ChangeOrdersTable switches the one COrders object to this strategy's own orders
                ' table, so CleanupTable and the deletes below act on that table only.
                oOrders.ChangeOrdersTable(oStrategy.UniqueID)
                oOrders.CleanupTable("")
                If sKeepFilter.Length = 0 Then
                    oStrategy.DeleteResultsNotInFL(sProfileDBPath)
                Else
                    oStrategy.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList)
                End If
            Next

            ' *** delete all the records in tblResults where symbol and strategy not in Profile 
            If Not oResultsMgr Is Nothing Then
                If sKeepFilter.Length = 0 Then
                    oResultsMgr.DeleteResultsNotInFL(sProfileDBPath, "")
                Else
                    oResultsMgr.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, "", sKeepFilter, bStaticList)
                End If
            End If

            ' *** cleanup pattern analysis data
            oOrders.CleanupTable("PatternAnalysis")
            oOrders.CleanupTable("PatternResults")

        Finally
            ' Dispose sits in Finally so the orders object is released even when a delete throws;
            ' the exception itself still reaches the caller.
            oOrders.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Each strategy lets go of the results database first, then both results managers are
    ''' disposed; AcquireResultsDatabase reverses this.
    ''' </summary>
    Public Overrides Sub ReleaseResultsDatabase()
        Dim oStrategy As CStrategyMain

        For Each oStrategy In mcolStrategies.Values
            oStrategy.ReleaseResultsDatabase()
        Next

        If Not moResultsMgr Is Nothing Then moResultsMgr.Dispose()
        If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.Dispose()
    End Sub

    ''' <summary>
    ''' Points every strategy at the new results file, then reinitializes the regular and DSS
    ''' managers against their global databases under this manager's unique ID.
    ''' </summary>
    Public Overrides Sub AcquireResultsDatabase(ByVal sResultsDB As String)
        Dim oStrategy As CStrategyMain

        For Each oStrategy In mcolStrategies.Values
            oStrategy.AcquireResultsDatabase(sResultsDB)
        Next

        If Not moResultsMgr Is Nothing Then moResultsMgr.Initialize(sResultsDB, msUniqueID, goDBResults)
        If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.Initialize(sResultsDB, msUniqueID, goDBResultsDSS)
    End Sub

#Region "IStrategyManager Reporting Methods"
    Public Sub DeleteSymbolOrders(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String,
                                    ByVal nSymbolType As enuSymbolType, ByVal bRegular As Boolean, ByVal bDSS As Boolean) Implements IStrategyManager.DeleteSymbolOrders

        ' The regular database has no null check here, so bRegular needs goDBResults to be open;
        ' the DSS pass is skipped when its database is missing.
        If bRegular Then DeleteSymbolOrdersInternal(sProfileName, sSymbol, sCountry, nSymbolType, goDBResults)
        If bDSS AndAlso Not goDBResultsDSS Is Nothing Then
            DeleteSymbolOrdersInternal(sProfileName, sSymbol, sCountry, nSymbolType, goDBResultsDSS)
        End If
    End Sub

    ''' <summary>
    ''' Removes the symbol's orders from the shared orders table first, then from each loaded
    ''' strategy's own table, reusing one COrders object throughout.
    ''' </summary>
    Private Sub DeleteSymbolOrdersInternal(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String,
                                           ByVal nSymbolType As enuSymbolType, ByVal oDBResults As Database)
        Dim oStrategy As CStrategyMain
        Dim oOrders As COrders

        oOrders = New COrders(oDBResults)
        oOrders.InitializeDB("", "")
        oOrders.DeleteSymbolOrders(sSymbol, sCountry, nSymbolType)

        For Each oStrategy In mcolStrategies.Values
            oOrders.ChangeOrdersTable(oStrategy.UniqueID)
            oOrders.DeleteSymbolOrders(sSymbol, sCountry, nSymbolType)
        Next
        oOrders.Dispose()
    End Sub


    ''' <summary>
    ''' The regular database is always processed; the DSS one only when the profile turns DSS on.
    ''' </summary>
    Public Sub DeleteStrategyOrders(ByVal sProfileName As String, ByVal sStrategyName As String) Implements IStrategyManager.DeleteStrategyOrders
        DeleteStrategyOrdersInternal(sProfileName, sStrategyName, goDBResults)
        If goProfile.ProcessDSS Then DeleteStrategyOrdersInternal(sProfileName, sStrategyName, goDBResultsDSS)
    End Sub

    Private Sub DeleteStrategyOrdersInternal(ByVal sProfileName As String, ByVal sStrategyName As String, ByVal oDBResults As Database)
        Dim oOrders As COrders

        oOrders = New COrders(oDBResults)
        Try
            ' Passing the strategy name to InitializeDB aims DeleteAllOrders at that strategy's
            ' orders, not the shared table.
            oOrders.InitializeDB(sStrategyName, "")
            oOrders.DeleteAllOrders()

        Finally
            oOrders.Dispose()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The array is sized to the collection count, so an empty collection yields a zero-length
    ''' array and a return value of 0.
    ''' </summary>
    Public Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer Implements IStrategyManager.GetStrategyNames
        Dim oStrategy As CStrategyMain
        Dim lCtr As Integer

        ReDim asStrategyNames(mcolStrategies.Count - 1)

        For Each oStrategy In mcolStrategies.Values
            asStrategyNames(lCtr) = oStrategy.UniqueID
            lCtr = lCtr + 1
        Next

        GetStrategyNames = lCtr
    End Function


    Public Property BestStrategy As String Implements IStrategyManager.BestStrategy
        Get
            ' The value lives in the General section of the profile INI; an empty string means no
            ' best strategy has been saved.
            BestStrategy = goProfileIni.LoadData("General", "BestStrategy", "")
        End Get
        Set(ByVal sValue As String)
            Dim BestStrategyOld As String

            BestStrategyOld = BestStrategy
            '*** Only Save and procedd to raise event BestStrategyChanged if the strategy is different from prev
            ' Above check fixes flickering in OmniTrader interface
            If BestStrategyOld <> sValue Then
                goProfileIni.SaveData("General", "BestStrategy", sValue)
                RaiseEvent BestStrategyChanged()
            End If
        End Set
    End Property

#Region "ValidateStrategySystems Methods"
    ''' <summary>
    ''' The short overloads pass Nothing for the database and connection, so the full overload opens
    ''' the strategy file itself by path.
    ''' </summary>
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String) As Boolean Implements IStrategyManager.ValidateStrategySystems
        Return ValidateStrategySystems(sStrategyPath, sStrategyPassWord, False, Nothing, Nothing)
    End Function

    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean) As Boolean Implements IStrategyManager.ValidateStrategySystems
        Return ValidateStrategySystems(sStrategyPath, sStrategyPassWord, bSilent, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns True only when every block in the strategy's voting tree passes ValidateStrategy. A
    ''' DAO database, when given, supplies the data source name; an open OLE DB connection, when
    ''' given, is wrapped instead of a new one being built with the password.
    ''' </summary>
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean, ByVal oDB As Database, ByVal oADOConn As OleDbConnection) As Boolean
        ' *** Loop through strategy checking for a missing system
        ' *** var used to set the update of timesettingmodifieddate
        Dim oVotingTree As New CVotingTree
        Dim colStrategies As New SortedList
        Dim sUID As String
        Dim oStrategy As CStrategyBlockBase
        Dim bOK As Boolean = True
        Dim oADOConnection As CADOConnection
        Dim sDataSource As String
        Dim bMasterStatus As Boolean = True

        ' This flag is set before any work, so GetBadSystemNames returns msBadSystemNames from
        ' here on, even if validation later throws.
        mbValidateStrategySystemsCalled = True
        If oDB Is Nothing Then
            sDataSource = sStrategyPath
        Else
            sDataSource = oDB.Name
        End If

        oVotingTree = New CVotingTree
        ' The voting tree lists the strategy's blocks; each block's UniqueID names its own
        ' "<UID>_Systems" table, which is checked below.
        oVotingTree.Load(sDataSource, "_VotingTree", sStrategyPassWord, oDB)
        colStrategies = oVotingTree.GetStrategies()

        If oADOConn Is Nothing Then
            oADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                        "Jet OLEDB:Engine Type=5;" & _
                        "Jet OLEDB:Compact Without Replica Repair=False;" & _
                        "Jet OLEDB:Create System Database=False;" & _
                        "Jet OLEDB:Database Locking Mode=1;" & _
                        "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                        "Jet OLEDB:Encrypt Database=False;" & _
                        "Jet OLEDB:Global Bulk Transactions=1;" & _
                        "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                        "Jet OLEDB:Registry Path=;" & _
                        "Jet OLEDB:SFP=False;" & _
                        "Jet OLEDB:System database=;" & _
                        "Extended Properties=;" & _
                        "Mode=Share Deny None;" & _
                        "Persist Security Info=False;" & _
                        "Data Source=" & sStrategyPath, sStrategyPassWord)
        Else
            oADOConnection = New CADOConnection(oADOConn)
        End If

        ' A connection passed in may already be open, so it is opened only when closed.
        If oADOConnection.State = ConnectionState.Closed Then
            oADOConnection.Open()
        End If

        Dim sMasterBadSystemNames As String
        Try
        For Each oStrategy In colStrategies.Values
            sUID = oStrategy.UniqueID
            bOK = ValidateStrategy(sUID, oADOConnection, bSilent)
            ' Non-short-circuit And keeps the loop going after a failure, so every block is
            ' checked and logged. Example: blocks A ok, B bad, C bad gives False with B's and C's
            ' lines joined.
            bMasterStatus = bMasterStatus And bOK

            If bOK = False Then
                ' ValidateStrategy resets msBadSystemNames for each block, so the failing block's
                ' text is copied out right away before the next call overwrites it.
                sMasterBadSystemNames &= msBadSystemNames
            End If
        Next

        If bMasterStatus = False Then
            ' Any failure stamps the manager's settings date with the current time.
            StrategyManagerSettingsDate = Now()
        End If
        ' After the loop, msBadSystemNames holds the lines for all failed blocks together, one
        ' "UID: names" line each, or is empty when all passed.
        msBadSystemNames = sMasterBadSystemNames
        Finally
            ' The connection wrapper is always closed and disposed here, whether it was built in
            ' this method or wrapped around the caller's connection.
            oADOConnection.Close()
            oADOConnection.Dispose()
        End Try
        oADOConnection = Nothing
        colStrategies.Clear()
        colStrategies = Nothing
        oVotingTree = Nothing

        Return bMasterStatus
    End Function

    ''' <summary>
    ''' Returns an empty string until ValidateStrategySystems has run at least once in this
    ''' instance.
    ''' </summary>
    Public Function GetBadSystemNames() As String Implements IStrategyManager.GetBadSystemNames
        If mbValidateStrategySystemsCalled = True Then
            Return msBadSystemNames
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Collects every .otp file in the PROFILES folder in the order Dir returns them; with no files
    ''' the array is left as passed in and 0 is returned.
    ''' </summary>
    Private Function GetAllProfileFilePaths(ByRef asPaths() As String) As Integer
        'Gets all the profile files from profile subfolder
        Dim sFile As String
        Dim lCtr As Integer

        sFile = Dir(UserAppPath & "\PROFILES\*.otp")

        Do While Len(sFile) > 0
            ReDim Preserve asPaths(lCtr)
            asPaths(lCtr) = UserAppPath & "\PROFILES\" & sFile
            lCtr = lCtr + 1
            sFile = Dir()
        Loop

        GetAllProfileFilePaths = lCtr
    End Function

    ' returns boolean where true if strategy is ok, false if strategy ought to be disabled
    Private Function ValidateStrategy(ByVal sUniqueID As String, ByVal oConnection As CADOConnection, Optional ByVal bSilent As Boolean = False) As Boolean
        Dim oRecADO As OleDbDataReader
        Dim sSystemName As String
        Dim sSystem As String
        Dim bOK As Boolean = True

        Try
            msBadSystemNames = ""
            bOK = True

            If oConnection.TableExists(sUniqueID & "_Systems") = False Then Return True

            ' *** Open the systems table in the strategy
            Dim sSQL As String
            ' Rows are sorted by name, so the bad-system list below comes out in alphabetical
            ' order.
            sSQL = "SELECT [Name], System, Enabled FROM [" & sUniqueID & "_Systems] ORDER BY Name ASC"
            oRecADO = oConnection.GetDataReaderEx(sSQL)

            ' *** loop through strategy systems, giving feedback on any missing systems
            Do While oRecADO.Read
                sSystemName = oRecADO.GetString(0)
                sSystem = oRecADO.GetString(1)
                If Not gcolAllSystems.ContainsKey(sSystem) Then
                    ' *** OK - telling user that a system is missing
                    If oRecADO.GetBoolean(2) = True Then
                        bOK = False
                        Dim sSSName As String = oConnection.Connection.DataSource.ToString()
                        msBadSystemNames = msBadSystemNames & sSystemName & ", "
                        Log("[Info] System Missing: " & sSystemName & " is enabled in block(" & sUniqueID & ")" & " of Strategy(" & sSSName & ")" & " can not be located.")
                    End If
                End If
            Loop

            ' *** truncate the trailing ", "
            If bOK = False Then
                ' Each name was added with ", " after it, so two characters are cut. Example:
                ' "Sys1, Sys2, " becomes "Sys1, Sys2", then "Blk: Sys1, Sys2" plus a new line.
                msBadSystemNames = Left(msBadSystemNames, msBadSystemNames.Length - 2)
                msBadSystemNames = sUniqueID & ": " & msBadSystemNames & vbNewLine
            End If

            ' *** close the recordset which closes the db connection on the standalones
            oRecADO.Close()
            oRecADO = Nothing

            Return bOK

        Catch ex As Exception
            ' The reader is closed before the exception is logged and rethrown, so the caller
            ' still sees the failure.
            If Not oRecADO Is Nothing Then oRecADO.Close()
            Log("ValidateStrategy failure: sUniqueID = " & sUniqueID & "  Message: " & ex.Message)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Finds usable strategy files and returns them ordered by name length, shortest first, ties
    ''' kept in Dir order. Example: "AB", "X", "ABC" come out as "X", "AB", "ABC". Callers must use
    ''' the returned count, since the array can have empty slots at the end.
    ''' </summary>
    Private Function GetAllStrategyFilePaths(ByRef asPaths() As String) As Integer
        'Gets all the strategy files from strategy subfolder
        Dim sFile As String
        Dim lAllCtr As Integer
        Dim lLen As Integer
        Dim lCtr As Integer
        Dim lIdx As Integer
        Dim asAllPaths() As String
        Dim sName As String

        sFile = Dir(UserAppPath & "\Strategies\*.ots")

        Do While Len(sFile) > 0
            ' The "*.ots" pattern can also match files whose extension only starts with ".ots", so
            ' the exact extension is checked again, ignoring case.
            If StrComp(Path.GetExtension(sFile), ".ots", vbTextCompare) = 0 Then
                ' *** care only about real strategy extension - not just same pre-extension string
                ReDim Preserve asAllPaths(lAllCtr)
                sName = Path.GetFileNameWithoutExtension(sFile)
                If Len(sName) > MAX_STRATEGY_LEN Then
                    Log(TL("Strategy name is too long. Limit to %1 characters. Ignoring strategy %2", MAX_STRATEGY_LEN, sName))
                    ' Next file
                ElseIf Not Len(sName) = Len(Trim(sName)) Then
                    Log(TL("Strategy name contains superseding or trailing spaces. Ignoring strategy %1", sName))
                    ' Next file
                ElseIf goSecurity.OTXPS AndAlso XPSHiddenStrategy(sFile) Then
                    ' *** SDK-1826
                Else
                    asAllPaths(lAllCtr) = UserAppPath & "\Strategies\" & sFile
                    lAllCtr = lAllCtr + 1
                End If
            End If
            sFile = Dir()
        Loop

        ' With no usable files the array is set to zero length, so the sizing below gives an empty
        ' result and a count of 0.
        If asAllPaths Is Nothing Then ReDim asAllPaths(-1)
        ReDim asPaths(asAllPaths.Length - 1)
        lCtr = 0
        ' Names longer than MAX_STRATEGY_LEN were already dropped, so going through lengths 1 to
        ' that limit places every accepted path exactly once.
        For lLen = 1 To MAX_STRATEGY_LEN
            For lIdx = 0 To lAllCtr - 1
                If Path.GetFileNameWithoutExtension(asAllPaths(lIdx)).Length = lLen Then
                    asPaths(lCtr) = asAllPaths(lIdx)
                    lCtr = lCtr + 1
                End If
            Next
        Next

        Return lCtr
    End Function

    Private Function XPSHiddenStrategy(ByVal sStrategy As String) As Boolean
        Dim oStrategyINI As CIni

        oStrategyINI = New CIni(UserAppPath & "\Strategies\" & sStrategy, "INI", "")
        ' Reads the Hidden key of the XPS section, defaulting to False when the key is missing.
        XPSHiddenStrategy = oStrategyINI.LoadData("XPS", "Hidden", False)
        oStrategyINI.Dispose()
        oStrategyINI = Nothing
    End Function

    ''' <summary>
    ''' Copies each TimeFrameEnabled_&lt;strategy&gt; key from the strategy's INI into the profile
    ''' INI, writing only where the values differ; nothing happens if the strategy has no such
    ''' section.
    ''' </summary>
    Private Sub UpdateTimeFrameEnabledData(ByVal sStrategy As String, ByVal oDB As Database)
        Dim oStrategyIni As CIni
        Dim lTotal As Integer
        Dim lIndex As Integer
        Dim bEnabled As Boolean
        Dim alsItems As SortedList
        Dim bTimeFrameSectionExists As Boolean
        oStrategyIni = New CIni(oDB.Name, "INI", "", oDB)
        bTimeFrameSectionExists = IsExistTimeFrameSectionStrategy(oStrategyIni, sStrategy)
        If bTimeFrameSectionExists Then
            oStrategyIni.GetItemListInSection("TimeFrameEnabled_" & sStrategy, alsItems)
            lTotal = alsItems.Count - 1

            For lIndex = 0 To lTotal
                bEnabled = oStrategyIni.LoadData("TimeFrameEnabled_" & sStrategy, alsItems.GetKey(lIndex), False)
                ' Using Not bEnabled as the profile default makes a missing profile key always
                ' count as different, so it is written. Example: strategy says True and profile
                ' lacks the key, so the default False differs and True is saved.
                If bEnabled <> goProfileIni.LoadData("TimeFrameEnabled_" & sStrategy, alsItems.GetKey(lIndex), Not bEnabled) Then
                    goProfileIni.SaveData("TimeFrameEnabled_" & sStrategy, alsItems.GetKey(lIndex), bEnabled)
                End If
            Next
        End If

        oStrategyIni.Dispose()
        oStrategyIni = Nothing
    End Sub

    ''' <summary>
    ''' Renames a file by adding ".ContainSystemNotFound". If a file already has the target name, it
    ''' is itself renamed first, recursively, so no name clashes. Example: with "a.ots" and
    ''' "a.ots.ContainSystemNotFound" present, the second becomes
    ''' "...ContainSystemNotFound.ContainSystemNotFound", then "a.ots" takes the freed name.
    ''' </summary>
    Private Sub FileAddExtension_ContainSystemNotFound(ByVal sOrigFile As String)
        Dim sNewFile As String
        Dim sTempFile As String

        sNewFile = sOrigFile & ".ContainSystemNotFound"
        sTempFile = Dir(sOrigFile)
        If Len(sTempFile) > 0 Then
            FileAddExtension_ContainSystemNotFound(sNewFile)
            System.IO.File.Move(sOrigFile, sNewFile)
        End If
    End Sub

    Private Function LoadVerifyCompileStrategies(ByVal sBestStrategy As String, ByRef colValidStrategies As ArrayList, ByRef colStrategies As SortedList) As Boolean
        ' returns True if any strategy compiled, false if not
        Dim i As Integer
        Dim lStep As Integer
        Dim lValidStrategies As Integer
        Dim asPaths() As String

        Try
            lStep = 1
            lValidStrategies = GetAllStrategyFilePaths(asPaths)
            lStep = 2
            For i = 0 To lValidStrategies - 1
                ' Non-short-circuit Or makes every file go through LoadVerifyCompileStrategy even
                ' after one has compiled; the result starts as False, so it is True only if at
                ' least one file compiled.
                LoadVerifyCompileStrategies = LoadVerifyCompileStrategies Or LoadVerifyCompileStrategy(asPaths(i), sBestStrategy, colValidStrategies, colStrategies)

            Next ' * lValidStrategies
        Catch e As Exception
            ' lStep tells whether the failure came from finding files or from the per-file loop;
            ' the exception is rethrown after logging.
            Log("LoadVerifyCompileStrategies failure. Step=" & lStep)
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the strategy was recompiled. A disabled strategy only has its scripts
    ''' cleaned. An enabled one that fails validation is cleaned, disabled and logged. A valid one
    ''' is added to colStrategies, compiled or not.
    ''' </summary>
    Private Function LoadVerifyCompileStrategy(ByVal sStrategyPath As String, ByVal sBestStrategy As String, ByRef colValidStrategies As ArrayList, ByRef colStrategies As SortedList) As Boolean
        Dim oStrategy As CStrategyMain
        Dim oStrategyDB As Database
        Dim oTempStratagyADOConn As OleDbConnection
        Dim sStrategzyName As String = ""
        Dim lStep As Integer
        Dim bValid As Boolean

        Try
            ' lStep records how far the method got, so the failure log can name the stage.
            lStep = 2
            ' Without a DAO engine the method leaves at once and returns False, with nothing
            ' opened.
            If goDBEngine Is Nothing Then Exit Function

            sStrategzyName = Path.GetFileNameWithoutExtension(sStrategyPath)
            ' *** call is changed to IsStrategyEnabled function - which will return true if Enabled flag is true, so any Strategy includes Enabled flag set to true is allowed.
            lStep = 3
            If IsStrategyEnabled(sStrategzyName) Then

                lStep = 4
                oStrategyDB = goDBEngine.OpenDatabase(sStrategyPath)
                oTempStratagyADOConn = New OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                        "Jet OLEDB:Engine Type=5;" & _
                                        "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                        "Jet OLEDB:Create System Database=False;" & _
                                        "Jet OLEDB:Database Locking Mode=1;" & _
                                        "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                        "Jet OLEDB:Encrypt Database=False;" & _
                                        "Jet OLEDB:Global Bulk Transactions=1;" & _
                                        "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                        "Jet OLEDB:Registry Path=;" & _
                                        "Jet OLEDB:SFP=False;" & _
                                        "Jet OLEDB:System database=;" & _
                                        "Extended Properties=;" & _
                                        "Mode=Share Deny None;" & _
                                        "Persist Security Info=False;" & _
                                        "Data Source=" & oStrategyDB.Name)
                oTempStratagyADOConn.Open()

                lStep = 5
                ' Paths already in colValidStrategies skip the system check and count as valid.
                If colValidStrategies.Contains(sStrategyPath) = True Then
                    bValid = True
                Else
                    ' The open DAO database and OLE DB connection are handed to the validation, so
                    ' the strategy file is not opened a second time.
                    bValid = ValidateStrategySystems(sStrategyPath, "", False, oStrategyDB, oTempStratagyADOConn)
                End If

                oStrategy = Nothing
                If bValid Then
                    lStep = 6
                    UpdateTimeFrameEnabledData(sStrategzyName, oStrategyDB) ' *** to get rid of references to disabled timeframes "Filter = "";" to "Time Frame = 0;" and "Strategy Expression = "";" to "Strategy Expression = "Data does not apply for this timeframe."
                    lStep = 7
                    ' *** since we have the path check first, don't need to call my reworked 
                    '   GetStrategiesModifiedDates which checks the folder of the strategy - we have a file
                    '   pass no items 'collection and GetStrategiesModifiedDates will check vs DB
                    If goIDE.MustCompileProject(sStrategzyName, enuVBACompileProject.Strategy, True, RoundDateToSeconds(CStrategyMain.GetSettingsDateFromDB(sStrategyPath, String.Empty, oStrategyDB)), New List(Of String)) Then
                        ' * Recompile the strategy if need be and add to the Strategy Manager collection 
                        oStrategy = AddStrategy(sStrategyPath, oStrategyDB, oTempStratagyADOConn, True)
                        oStrategy.CompileStrategy(sStrategzyName, True, False)
                        LoadVerifyCompileStrategy = True
                    Else
                        ' *** non-compiled add to compiled collection (this does not slow anything down in load
                        oStrategy = AddStrategy(sStrategyPath, oStrategyDB, oTempStratagyADOConn, True)
                    End If

                    lStep = 8
                    ' The strategy is keyed by its file name without extension; SortedList.Add
                    ' throws on a duplicate key, which would end in the catch block below.
                    colStrategies.Add(sStrategzyName, oStrategy)
                End If

                ' Both handles on the file are released before a strategy can be disabled below.
                oTempStratagyADOConn.Close()
                oTempStratagyADOConn.Dispose()
                oTempStratagyADOConn = Nothing

                oStrategyDB.Close()
                oStrategyDB = Nothing

                If bValid = False Then
                    lStep = 9
                    CleanStrategyScripts(sStrategzyName)
                    lStep = 10
                    DisableStrategy(sStrategzyName)
                    Log("[Info] Disabled strategy: " & sStrategzyName)
                End If

            Else
                lStep = 11
                CleanStrategyScripts(sStrategzyName)

            End If


        Catch e As Exception
            ' The log records the stage reached, the saved and current best strategy, and
            ' whichever database or connection was open, then resources are released and the
            ' exception is rethrown.
            Log("LoadVerifyCompileStrategy failure. Step=" & lStep & vbNewLine & vbTab & "Strategy=" & sStrategzyName & ", BestStrategy Saved=" & sBestStrategy & ", BestStrategy Current=" & Me.BestStrategy & vbNewLine & vbTab & "oDB-" & If(oStrategyDB Is Nothing, "", oStrategyDB.Name) & vbTab & "ADO-" & If(oTempStratagyADOConn Is Nothing, "", oTempStratagyADOConn.ConnectionString))
            If Not oTempStratagyADOConn Is Nothing Then oTempStratagyADOConn.Dispose()
            If Not oStrategyDB Is Nothing Then oStrategyDB.Close()
            Throw e
        End Try

    End Function

#End Region


End Class
