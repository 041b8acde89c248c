Option Explicit On

Imports CallaRo
Imports CALMEVIA.modVBA
Imports System.IO
Imports System.Collections.Generic

Imports System.Runtime.InteropServices

<ComClass(CVotingEngineLib.ClassId, CVotingEngineLib.InterfaceId)> _
Public Class CVotingEngineLib
    Implements IDisposable, IOTVBAScriptNotify, IVotingEngineLib


#Region "CVotingEngineLib Member Variables"
    Public Const ClassId As String = "95BE9224-F3AB-4AF9-AA14-8EC53FCB8C03"
    Public Const InterfaceId As String = "75F39BB7-E5F0-40D9-8DF0-1302ADB75879"


    ' private data member
    Private moStopsLib As New NorriVo.CStopsLib
    Private moSystemsLib As New BraveLor.CSystemsLib
    Private moIndicatorsLib As New GartaRa.CNSIndicatorMain
    Private moDataStoreLib As New PrilaVikStoreAPI.CDataStoreLib
    Private moBaseLib As New CallaRo.CBaseLib
    Private moLanguageLib As New VelsaNor.CLanguageLib
    Private msLogFileName As String
    Private moChannel As System.Runtime.Remoting.Channels.IChannel
    Private mnVBAScriptUniqueID As Integer = 0
    Private mcolPaths As SortedList
    Private mbInitialized As Boolean
    Private Shared mcolScoringBlocks As SortedList(Of String, CStrategyBlockBase)

#End Region

#Region "Initialization"

    '*******************************************************************************
    '* InitializeRemoteChannel
    '*
    '* Description: Initialize the remote channel, needed for OT
    '*
    '*******************************************************************************
    Public Sub InitializeRemoteChannel()
        moChannel = PelviLix.CRemoting.InitializeRemoteChannel(0, False, System.Runtime.Serialization.Formatters.TypeFilterLevel.Full)
    End Sub

    '*******************************************************************************
    '* TerminateRemoteChannel
    '*
    '* Description: Terminate the remote channel
    '*
    '*******************************************************************************
    Private Sub TerminateRemoteChannel()
        PelviLix.CRemoting.TerminateRemoteChannel(moChannel)
        moChannel = Nothing
    End Sub

    '*******************************************************************************
    '* InitError
    '*
    '* Description: Initialize other object's difficult error handling
    '*
    '*******************************************************************************
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim nErrorLabel As Integer

        CallaRo.modOTError.InitError(sPath, sLogFileName)
        Try
            nErrorLabel = 1
            modSDK.SetLogFileName(sLogFileName)
            moIndicatorsLib = New GartaRa.CNSIndicatorMain

            nErrorLabel = 2
            moStopsLib = New NorriVo.CStopsLib

            nErrorLabel = 3
            moSystemsLib = New BraveLor.CSystemsLib

            nErrorLabel = 4
            goNeuralNetworkLib = New NSNeuralNetworkSolver.CNeuralNetworkLib

            nErrorLabel = 5
            goGeneticAlgorithmLib = New DaldeVex.CGeneticAlgorithmLib

            nErrorLabel = 6
            moDataStoreLib = New PrilaVikStoreAPI.CDataStoreLib

            nErrorLabel = 7
            moBaseLib = New CallaRo.CBaseLib

            nErrorLabel = 8
            msLogFileName = sLogFileName
            moDataStoreLib.InitError(sPath, sLogFileName)

            nErrorLabel = 9
            goGeneticAlgorithmLib.InitError(sPath, sLogFileName)

            nErrorLabel = 10
            moIndicatorsLib.InitError(sPath, sLogFileName)

            nErrorLabel = 11
            VelsaNor.modErrorLanguage.InitError(sPath, sLogFileName)

            nErrorLabel = 12
            goNeuralNetworkLib.InitError(sPath, sLogFileName)

            nErrorLabel = 13
            moStopsLib.InitError(sPath, sLogFileName)

            nErrorLabel = 14
            moSystemsLib.InitError(sPath, sLogFileName)

            nErrorLabel = 15
            CALMEVIA.modVBA.InitError(sPath, sLogFileName)

            nErrorLabel = 16
            PelviLix.modUtility.InitError(sPath, sLogFileName)

            nErrorLabel = 17

        Catch oExcept As Exception
            Dim sMessage As String

            ' give locals a chance
            Select Case nErrorLabel
                Case 0
                    sMessage = "Pre-other libraries " & nErrorLabel.ToString
                Case 1
                    sMessage = "Unable to create the indicator library object " & nErrorLabel.ToString
                Case 2
                    sMessage = "Unable to create the stops library object " & nErrorLabel.ToString
                Case 3
                    sMessage = "Unable to create the systems library object " & nErrorLabel.ToString
                Case 4
                    sMessage = "Unable to create the NN library object " & nErrorLabel.ToString
                Case 5
                    sMessage = "Unable to create the GA library object " & nErrorLabel.ToString
                Case 6
                    sMessage = "Unable to create the DataStore library object " & nErrorLabel.ToString
                Case 7
                    sMessage = "Unable to create the Base library object " & nErrorLabel.ToString
                Case 8
                    sMessage = "Unable to initialize DataStore error handling " & nErrorLabel.ToString
                Case 9
                    sMessage = "Unable to initialize GA error handling " & nErrorLabel.ToString
                Case 10
                    sMessage = "Unable to initialize indicators error handling " & nErrorLabel.ToString
                Case 11
                    sMessage = "Unable to initialize Language error handling " & nErrorLabel.ToString
                Case 12
                    sMessage = "Unable to initialize NN error handling " & nErrorLabel.ToString
                Case 13
                    sMessage = "Unable to initialize stops error handling " & nErrorLabel.ToString
                Case 14
                    sMessage = "Unable to initialize systems error handling " & nErrorLabel.ToString
                Case 15
                    sMessage = "Unable to initialize VBA error handling " & nErrorLabel.ToString
                Case 16
                    sMessage = "Unable to initialize utility error handling " & nErrorLabel.ToString
                Case Else
                    sMessage = "Unable to initialize " & nErrorLabel.ToString & " error handling (unknown label)"
            End Select
            Log(sMessage)

            ' then throw the error back out
            Throw oExcept
        End Try

    End Sub


#End Region

#Region "Error Handling"

    ' Handles the features for multiple insertion of exception types in the Filtering
    ' Get a new CException thrown the other libraries and add it in the filter 
    ' Attention: If you ever decide to use this function ALWAYS do it in the most upper class possible. If you use it in a class
    ' derriving from CErrorHandling, you will need to change the type cast of the object m_oErrorHandling
    ' (relative to VotingEngineLib and IndicatorsLib it's GardaRixHandling)
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        AddFilterException(sExceptionTypeName, 0)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Call CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        moDataStoreLib.AddFilterException(sExceptionTypeName, nErrorNr)
        goGeneticAlgorithmLib.AddFilterException(sExceptionTypeName, nErrorNr)
        moIndicatorsLib.AddFilterException(sExceptionTypeName, nErrorNr)
        VelsaNor.modErrorLanguage.AddFilterException(sExceptionTypeName, nErrorNr)
        goNeuralNetworkLib.AddFilterException(sExceptionTypeName, nErrorNr)
        moStopsLib.AddFilterException(sExceptionTypeName, nErrorNr)
        moSystemsLib.AddFilterException(sExceptionTypeName, nErrorNr)
        CALMEVIA.modVBA.AddFilterException(sExceptionTypeName, nErrorNr)
        PelviLix.modUtility.AddFilterException(sExceptionTypeName, nErrorNr)
        ' Any new libs should be added here... 
    End Sub

    '*******************************************************************************
    '* ReInitialize
    '*
    '* Description: Re-Initialize the security object 
    '*
    '*******************************************************************************
    Public Sub ReInitialize()
        If Not goSecurity Is Nothing Then
            Call goSecurity.Initialize()
        End If
    End Sub

    '*******************************************************************************
    '* ErrorOccurred
    '*
    '* Description: checks if an error has occured in any of the classes
    '*
    '*******************************************************************************
    Public Function ErrorOccurred() As Boolean
        ErrorOccurred = modOTError.ErrorOccurred Or _
                        moIndicatorsLib.ErrorOccurred() Or _
                        moStopsLib.ErrorOccurred() Or _
                        moSystemsLib.ErrorOccurred Or _
                        PelviLix.modUtility.ErrorOccurred Or _
                        VelsaNor.modErrorLanguage.ErrorOccurred Or _
                        CALMEVIA.modVBA.ErrorOccurred Or _
                        goGeneticAlgorithmLib.ErrorOccurred Or _
                        goNeuralNetworkLib.ErrorOccurred Or _
                        moDataStoreLib.ErrorOccurred Or _
                        moBaseLib.ErrorOccurred
    End Function

    '*******************************************************************************
    '* ResetError
    '*
    '* Description: reset the error flag of each class
    '*
    '*******************************************************************************
    Public Sub ResetError()
        modOTError.ResetError()

        moIndicatorsLib.ResetError()

        moStopsLib.ResetError()

        moSystemsLib.ResetError()

        PelviLix.modUtility.ResetError()

        VelsaNor.modErrorLanguage.ResetError()

        CALMEVIA.modVBA.ResetError()

        goGeneticAlgorithmLib.ResetError()

        goNeuralNetworkLib.ResetError()

        moDataStoreLib.ResetError()

        moBaseLib.ResetError()
    End Sub


    '*******************************************************************************
    '* TestErrorHandling
    '*
    '* Description: check that the error handling works, set flag to raise no error at all, 
    '*              or that the errors will be re-dispatched or absorbed...
    '*  bErrorHasBeenSolved =  true will produce no error at all
    '*  bErrorHasBeenSolved = False will NOT absorb the error
    '*
    '*******************************************************************************
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
    End Sub

    ' Overload of VB TestErrorHandling
    Public Sub TestIndicatorsErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        moIndicatorsLib.TestErrorHandling(bErrorHasBeenSolved)
    End Sub
    Public Sub TestSystemsErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        moSystemsLib.TestErrorHandling(bErrorHasBeenSolved)
    End Sub
    Public Sub TestStopsErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        moStopsLib.TestErrorHandling(bErrorHasBeenSolved)
    End Sub

    '*******************************************************************************
    '* SetDebugMode
    '*
    '* Description: set the global variable gbDebug (accessed via c++ code)
    '*   gbDebug = True will set various things to debugmode (like log file debug messages...
    '*
    '*******************************************************************************
    Public Sub SetDebugMode(ByVal bDebug As Boolean)
        gbDebug = bDebug
    End Sub

#End Region

#Region "Initialize SDK (extracted from OTUse function TestInitialize)"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' InitializeVotingEngine
    '
    ' This code initializes the electronic file
    ' 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub InitVotingEngine(ByVal sAppPath As String)
        goIVotingEngineLib = Me

        If Not Directory.Exists(sAppPath & "\SDK") Then
            Directory.CreateDirectory(sAppPath & "\SDK")
        End If

        mcolPaths = New SortedList

        InitVotingEngineDoIt(Nothing)


        If gtsOptimize.TraceError = True Then
        End If

        moBaseLib.InitSDK(AddressOf CreatePlottableObject, AddressOf LoadPlottableStrategyBlock)
    End Sub

    Public Function WaitInitVotingEngine() As String
        Dim nEndTime As Date

        ' Wait for InitSDK to complete
        nEndTime = Now
        While (Not (mbInitialized) AndAlso (nEndTime.AddSeconds(60) > Now))
            goProcess.DoEvents(True)
            Threading.Thread.Sleep(10)
        End While

        ' Compile script
        CALMEVIA.modSDKWrapper.Compile()

        ' Allow traditional initialization to proceed
        If (goSecurity.AuthorizedPRO) Then
            AddVBAScript(enumVBAScriptType.eIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, gksVBAIndicator)
            AddVBAScript(enumVBAScriptType.ePreFilter, gcolAllFilters, gcolAllfiltersPath, Nothing, gksVBAFilter)
            AddVBAScript(enumVBAScriptType.eStop, gcolAllStops, gcolAllStopsPath, gcolAllStopObjects, gksVBAStop)
            AddVBAScript(enumVBAScriptType.eSystem, gcolAllSystems, gcolAllSystemsPath, gcolAllSystemObjects, gksVBASystem)
        End If

        ' Allow alternate indicator initializations to proceed in all cases
        AddVBAScript(enumVBAScriptType.eQuickIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, gksVBAQuickIndicator)
        AddVBAScript(enumVBAScriptType.eInternalIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, gksVBAInternalIndicator)

        ' Validate plugin DLLs
        Return ValidatePlugins(mcolPaths)
    End Function

    Private Sub InitVotingEngineDoIt(ByVal oState As Object)
        Dim sAppPath As String

        sAppPath = PelviLix.modAppUtils.AppPath
        InitializeIndicators(sAppPath, mcolPaths)
        InitializeStops(sAppPath, mcolPaths)
        InitializeSystems(sAppPath, mcolPaths)
        InitializeFilters(sAppPath, mcolPaths)
        InitializeStrategyBlocks(sAppPath, mcolPaths)

        moLanguageLib.InitSDK(gcolAllIndicators, gcolAllIndicatorsByShortName, gcolAllSystems)
        mbInitialized = True
    End Sub

    ' Strategy Blocks
    ' Critical regulatory use of static ITradePlanManager to avoid marshalling at C++ to .NET boundary.
    Public Sub SetTradePlanManager(ByVal oTradePlanManager As CallaRo.ITradePlanManager)
        ' Since oTradeManger is a reference type, marshalling is not an issue
        goTradePlanManager = oTradePlanManager
    End Sub

    Public Sub SetFulcrumManager(ByVal oFulcrumManager As CallaRo.IFulcrumManager)
        ' Since oFulcrumManager is a reference type, marshalling is not an issue
        goFulcrumManager = oFulcrumManager
    End Sub

    Public Sub GetSDKProgIDs(ByRef asIndicators() As String, ByRef asIndicatorsKey() As String, ByRef asStops() As String, ByRef asStopsKey() As String, ByRef asSystems() As String, ByRef asSystemsKey() As String, ByRef asBlocks() As String, ByRef asBlocksKey() As String)
        Dim i As Integer

        ReDim asIndicators(CInt(gcolAllIndicators.Count - 1))
        ReDim asIndicatorsKey(CInt(gcolAllIndicators.Count - 1))
        ReDim asStops(CInt(gcolAllStops.Count - 1))
        ReDim asStopsKey(CInt(gcolAllStops.Count - 1))
        ReDim asSystems(CInt(gcolAllSystems.Count - 1))
        ReDim asSystemsKey(CInt(gcolAllSystems.Count - 1))
        ReDim asBlocks(CInt(gcolAllStrategyBlocks.Count - 1))
        ReDim asBlocksKey(CInt(gcolAllStrategyBlocks.Count - 1))
        For i = 0 To CInt(gcolAllIndicators.Count - 1)
            asIndicators(i) = CStr(gcolAllIndicators.GetByIndex(i))
            asIndicatorsKey(i) = CStr(gcolAllIndicators.GetKey(i))
        Next i
        For i = 0 To CInt(gcolAllStops.Count - 1)
            asStops(i) = CStr(gcolAllStops.GetByIndex(i))
            asStopsKey(i) = CStr(gcolAllStops.GetKey(i))
        Next i
        For i = 0 To CInt(gcolAllSystems.Count - 1)
            asSystems(i) = CStr(gcolAllSystems.GetByIndex(i))
            asSystemsKey(i) = CStr(gcolAllSystems.GetKey(i))
        Next i
        gcolAllStrategyBlocks.Values.CopyTo(asBlocks, 0)
        gcolAllStrategyBlocks.Keys.CopyTo(asBlocksKey, 0)
    End Sub

    Public Function ContainsIndicator(ByVal sName As String) As Boolean
        Return gcolAllIndicators.ContainsKey(sName)
    End Function

    ' Validate plugin DLLs
    Private Function ValidatePlugins(ByVal colPaths As SortedList) As String
        Dim nItems As Integer, i As Integer
        Dim nType As Integer

        nItems = colPaths.Count - 1
        For i = 0 To nItems
            nType = CInt(colPaths.GetByIndex(i))
            If nType = 0 Then ' Error in the PLUGIN !!! can't load it...
                '                if they remove the library and don't do code updates first (since code updates requires plugins)
                '                if they do UpdateAfterChange far enough and get into cant load plugin issues
                '                or if they change the XML far enough to get into a can't load plugin error
                If InStr(colPaths.GetKey(i), "DChannelSystem", CompareMethod.Text) > 0 Then  'Money Zone One project has this system so no problem with this
                    If goSecurity.AuthorizedMoneyZone2 AndAlso (InStr(colPaths.GetKey(i), "NSMoneyZone", CompareMethod.Text) = 1) Then
                        ' If Money Zone 2 is not authorized these systems 
                        ' won't be there anyway so no problem
                        ValidatePlugins = colPaths.GetKey(i)
                        Exit Function
                    End If
                Else
                    ValidatePlugins = colPaths.GetKey(i)
                    Exit Function
                End If
            End If
        Next i
        Return Nothing
    End Function

    Public Sub Initialize()
        goSecurity.Initialize()

        Dim sThreadId As String
        If (Not System.Threading.Thread.CurrentThread Is Nothing) Then
            sThreadId = CStr(System.Threading.Thread.CurrentThread.ManagedThreadId)
        Else
            sThreadId = "N/A"
        End If

        modOTError.Log("Application Main Thread Id: Managed={0}, Non-Managed={1}", sThreadId, System.AppDomain.GetCurrentThreadId())
    End Sub

    Public Sub ForceGC()
        ForceGCShared()
    End Sub

    Public Shared Sub ForceGCShared()
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

#End Region


#Region "Get the collections of ProgID/Path for Indicators, Stops and Systems (same as in GUI)"

    Public Sub GetSDKCollections(ByRef colAllStops As SortedList, ByRef colAllIndicators As SortedList, ByRef colAllSystems As SortedList)

        '' This can be used to bind the Indicators, Stops and Systems to a list for the export optimization to show the Indicators, Stops and Systems names
        colAllStops = gcolAllStops
        colAllIndicators = gcolAllIndicators
        colAllSystems = gcolAllSystems

    End Sub


#End Region


#Region "VBA Compilation (for the GUI)"

    '****************************************************************
    '* Name: VBAScriptNotifyName
    '*
    '* Description: the name of the event to script access
    '*
    '****************************************************************
    ReadOnly Property VBAScriptNotifyName() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
        Get
            VBAScriptNotifyName = "CVotingEngineLib"
        End Get
    End Property
    '****************************************************************
    '* Name: VBAScriptNotifyPriority
    '*
    '* Description: the notification priority
    '*
    '****************************************************************
    ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
        Get
            VBAScriptNotifyPriority = enumNotifyPriority.eVotingEngine
        End Get
    End Property

    '****************************************************************
    '* Name: VBAScriptNotifyUniqueID write property
    '*
    '* Description: Set the Script notify unique identifier
    '*
    '****************************************************************
    Property VBAScriptNotifyUniqueID() As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
        Get
            VBAScriptNotifyUniqueID = mnVBAScriptUniqueID
        End Get
        Set(ByVal nVBAScriptUniqueID As Integer)
            mnVBAScriptUniqueID = nVBAScriptUniqueID
        End Set
    End Property

    Sub VBAScriptChanged(ByRef anType() As CallaRo.enumVBAScriptType, ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
        ' make sure all vba moneyzone progids are checked
        AddVBAScript(enumVBAScriptType.eIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, gksVBAIndicator)
        AddVBAScript(enumVBAScriptType.eQuickIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, gksVBAQuickIndicator)
        AddVBAScript(enumVBAScriptType.eInternalIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, gksVBAInternalIndicator)
        AddVBAScript(enumVBAScriptType.eSystem, gcolAllSystems, gcolAllSystemsPath, gcolAllSystemObjects, gksVBASystem)
        AddVBAScript(enumVBAScriptType.eStop, gcolAllStops, gcolAllStopsPath, gcolAllStopObjects, gksVBAStop)

    End Sub

    Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgId As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
        Select Case nType
            Case enumVBAScriptType.eIndicator
                DeleteVBAScript(sProgId, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects)
            Case enumVBAScriptType.eQuickIndicator
                DeleteVBAScript(sProgId, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects)
            Case enumVBAScriptType.eInternalIndicator
                DeleteVBAScript(sProgId, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects)
            Case enumVBAScriptType.eSystem
                DeleteVBAScript(sProgId, gcolAllSystems, gcolAllSystemsPath, gcolAllSystemObjects)
            Case enumVBAScriptType.eStop
                DeleteVBAScript(sProgId, gcolAllStops, gcolAllStopsPath, gcolAllStopObjects)
            Case enumVBAScriptType.ePreFilter
                DeleteVBAScript(sProgId, gcolAllFilters, gcolAllfiltersPath, Nothing)
            Case enumVBAScriptType.eMeasurement

            Case enumVBAScriptType.eExceptionHandlersManager


            Case enumVBAScriptType.eEngineSDKCore


            Case enumVBAScriptType.eParsingEngine


            Case enumVBAScriptType.eSandBox

            Case enumVBAScriptType.eExtra


            Case enumVBAScriptType.ePlotable

            Case enumVBAScriptType.eOscillatorPlotable

            Case enumVBAScriptType.eMultiScaleIndexPlotable

            Case enumVBAScriptType.eReversalDot

            Case enumVBAScriptType.eSystemHelper
            Case enumVBAScriptType.eSystemRestRules

            Case enumVBAScriptType.ePrimitivePlotable

            Case enumVBAScriptType.eAPlusPrimitivePlotable

        End Select
    End Sub

    Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
        ' do nothing here
    End Sub

    ' Delegate updated
    Sub DelegatesUpdated(ByVal nType As CallaRo.enuVBACompileProject) Implements IOTVBAScriptNotify.DelegatesUpdated
    End Sub

#End Region 'VBA Compilation (for the GUI)


#Region "Create Indicators, Stops, Systems and StrategyBlocks"

    Public Shared Function CreatePlottableObjectWithUserSettings(ByVal sPath As String, ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As CallaRo.CPlottableBase
        Return CreatePlottableObject(sPath, sProgID, True, bHeatmap, bMarketVision)
    End Function
    Public Shared Function CreatePlottableObject(ByVal sPath As String, ByVal sProgID As String) As CallaRo.CPlottableBase
        Return CreatePlottableObject(sPath, sProgID, False, False, False)
    End Function
    Public Shared Function CreatePlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As CallaRo.CPlottableBase
        Return CreatePlottableObject(sPath, sProgID, False, bHeatmap, bMarketVision)
    End Function

    ' This instantiates and returns from a path and a ProgId
    Private Shared Function CreatePlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As CallaRo.CPlottableBase
        Dim oPlot As CallaRo.CPlottableBase

        Try
            ' Use the full path
            ' Local object communication occurs over a singleton object (less support for marshalling)
            ' Also we get mSoAllReferences support this way (unlike ActiveX instantiation)

            ' ??? Can we make VBAScriptEngine a singleton object?...
            '    Remote vs. Local
            ' ??? crash remoting here if you can't create library

            If StrComp(Left(sProgID, gksVBAIndicator.Length), gksVBAIndicator, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBAIndicator(sPath, False, False)

            ElseIf StrComp(Left(sProgID, gksVBAQuickIndicator.Length), gksVBAQuickIndicator, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBAIndicator(sPath, True, False)

            ElseIf StrComp(Left(sProgID, gksVBAInternalIndicator.Length), gksVBAInternalIndicator, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBAIndicator(sPath, False, True)

            ElseIf StrComp(Left(sProgID, gksVBASystem.Length), gksVBASystem, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBASystem(sPath)

            ElseIf StrComp(Left(sProgID, gksVBAStop.Length), gksVBAStop, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBAStop(sPath)

            ElseIf StrComp(Left(sProgID, gksVBAFilter.Length), gksVBAFilter, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBAFilter(sPath)

            ElseIf StrComp(Left(sProgID, gksVBAMeasurement.Length), gksVBAMeasurement, CompareMethod.Text) = 0 Then
                oPlot = New CALMEVIA.CVBAMeasurement(sPath)

            Else
                Dim oHandle As System.Runtime.Remoting.ObjectHandle

                oHandle = System.Activator.CreateInstanceFrom(sPath, sProgID)

                oPlot = CType(oHandle.Unwrap(), CallaRo.CPlottableBase)

                ' Make Heatmap Call to make any visual changes on the object
                If bHeatmap = True Then
                    oPlot.MakeHeatmap()
                End If

                ' Make MarketVision Call to make any visual changes on the object
                If bMarketVision = True Then
                    oPlot.MakeMarketVision()
                End If

                ' load the parameters from the users INI file, or the standard if the users file doesn't exist.
                If bLoadUserSettings = True Then
                    ' This is needed, because this library has no access to the scripts
                    ' and the scripts have no access to this library ???
                    Call PelviLix.CPlottableUtil.LoadPlottable(oPlot, True, True, PelviLix.modUtilityMain.goGlobals.goIni, oPlot.ShortName, False)
                End If

            End If

            If Not oPlot Is Nothing Then
                If TypeOf oPlot Is CallaRo.CIndicatorBase Then
                    oPlot = New VelsaNor.CIndicatorWrapper(CType(oPlot, CallaRo.CIndicatorBase))
                End If

                ' Add the library of CIndicatorObject to the oPlottable so we can use the correct wizard for changing Indicators GUI options.
                If TypeOf oPlot Is CallaRo.CIndicatorBase AndAlso oPlot.Name IsNot Nothing _
                AndAlso gcolAllIndicatorObjects.ContainsKey(oPlot.Name) Then
                    oPlot.Library = gcolAllIndicatorObjects(oPlot.Name).Library

                ElseIf TypeOf oPlot Is CallaRo.CSystemBase AndAlso oPlot.ShortName IsNot Nothing _
                AndAlso gcolAllSystemObjects.ContainsKey(oPlot.ShortName) Then
                    oPlot.Library = gcolAllSystemObjects(oPlot.ShortName).Library

                End If
            End If

            Return oPlot
        Catch oExcept As Exception
            Log("CreatePlottableObject(" & sProgID & "): Invalid version detected of: '" & sPath & "'!")
            Throw New PelviLix.CException(Err.Number, Err.Description, oExcept)
        End Try
    End Function

    Public Shared Function CreatePlottableObject(ByVal sProgID As String) As CallaRo.CPlottableBase
        Return CreatePlottableObject(sProgID, False, False, False)
    End Function

    Public Shared Function CreatePlottableObjectWithUserSettings(ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As CallaRo.CPlottableBase
        Return CreatePlottableObject(sProgID, True, bHeatmap, bMarketVision)
    End Function

    ' This instantiates and returns from just a ProgId
    Private Shared Function CreatePlottableObject(ByVal sProgID As String, ByVal bLoadUserSettings As Boolean, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As CallaRo.CPlottableBase
        Dim oPlot As CallaRo.CPlottableBase = Nothing
        Dim sPath As String

        ' The language (085) names the indicator engine's classes in the platform's namespace for
        ' it, 078's INDI_NAMESPACE (NSIndi): here 084's GartaRa
        If sProgID.StartsWith(INDI_NAMESPACE & ".", StringComparison.OrdinalIgnoreCase) Then sProgID = GetType(GartaRa.CIndicatorLib).Namespace & sProgID.Substring(INDI_NAMESPACE.Length)
        If sProgID.IndexOf(".") < 0 Then
            ' Find first match based on short-form name
            sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
            If sPath Is Nothing Then sPath = FindPathByClassName(gcolAllSystemsPath, sProgID, sProgID)
            If sPath Is Nothing Then sPath = FindPathByClassName(gcolAllStopsPath, sProgID, sProgID)
        Else
            ' Find exact match based on long-form name
            sPath = gcolAllIndicatorsPath.Item(sProgID)
            If sPath Is Nothing Then sPath = gcolAllSystemsPath.Item(sProgID)
            If sPath Is Nothing Then sPath = gcolAllStopsPath.Item(sProgID)
            If sPath Is Nothing Then sPath = gcolAllfiltersPath.Item(sProgID)
        End If

        If Not sPath Is Nothing Then
            oPlot = CreatePlottableObject(sPath, sProgID, bLoadUserSettings, bHeatmap, bMarketVision)

        Else
            ' There was no path for ProgId. In that event, we will
            ' try to instantiate the object based on the ProgId alone.
            ' VB 6.0 will typically have entries in ProgId that are
            ' typically not in path lists. '

            Try
                ' This test is a temporary hack to deal with the fact that the two Money Zone
                ' System Developers Guides (on CD) are the same
                ' As a result, we loaded both of these systems -- regardless of authorized
                ' Money Zone system detected at installtion.
                If goSecurity.AuthorizedMoneyZone2 AndAlso sProgID.IndexOf("NSMoneyZone") >= 0 Then
                    Return Nothing
                ElseIf Not goSecurity.AuthorizedMoneyZone2 AndAlso sProgID.IndexOf("NSMoneyZoneTwo") >= 0 Then
                    Return Nothing
                Else
                    oPlot = CType(CreateObject(sProgID, ""), CallaRo.CPlottableBase)
                End If
            Catch
                Return Nothing
            End Try
        End If

        Return oPlot
    End Function

    '''''''
    'Example code to load saved indicator/system parameter settings into a strategy block
    '''''''
    Public Shared Function LoadPlottableStrategyBlock(ByVal oPlottable As CPlottableBase) As CPlottableBase
        If mcolScoringBlocks Is Nothing Then mcolScoringBlocks = New SortedList(Of String, CStrategyBlockBase)

        If StrComp(oPlottable.ToString, "ValdeDor.CIndicatorNNScore", CompareMethod.Text) = 0 Then
            ' Special case: Create a unique CBlockScoring object for every unique system and N value!
            Dim sSysName As String = oPlottable.ParameterValueString(1)
            Dim sBlockName As String = "NN Score"
            If oPlottable.ParameterValue(0) > 0 Then sBlockName &= CInt(oPlottable.ParameterValue(0))
            Dim sBlockKey As String = sSysName & ";" & CInt(oPlottable.ParameterValue(0))
            If Not mcolScoringBlocks.ContainsKey(sBlockKey) Then
                Dim oScoring As New CBlockScoring
                oScoring.UniqueID = sBlockName
                Dim sFilePath As String = AppDomain.CurrentDomain.BaseDirectory & "Strategies\" & sSysName & ".ots"
                If IO.File.Exists(sFilePath) Then
                    Call oScoring.LoadSettings(sFilePath, "", "", "")
                End If

                mcolScoringBlocks.Add(sBlockKey, oScoring)
            End If

            ' Backwards compabibility support that copies NNScore config settings into an equivalent CBlockScoring object
            If mcolScoringBlocks.ContainsKey(sBlockKey) Then
                oPlottable.StrategyBlock = mcolScoringBlocks(sBlockKey)
                oPlottable.StrategyName = sSysName
            End If
        End If

        Return oPlottable
    End Function

    <Obsolete("Method should only be used from within VB60!", True)> _
    Function CreatePlottableObjectVB(ByVal sProgID As String) As CallaRo.INSPlottable
        Return CreatePlottableObject(sProgID)
    End Function
    <Obsolete("Method should only be used from within VB60!", True)> _
    Function CreatePlottableObjectWithUserSettingsVB(ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As CallaRo.INSPlottable
        Return CreatePlottableObjectWithUserSettings(sProgID, bHeatmap, bMarketVision)
    End Function

    ''' <summary>
    ''' Shows a probe's icon from a resource stream, releasing the stream and the image it replaces.
    ''' </summary>
    Friend Shared Sub SetProbeImage(ByVal oPicture As System.Windows.Forms.PictureBox, ByVal oStream As IO.Stream)
        Dim oOld As System.Drawing.Image = oPicture.Image
        Using oStream
            Using oImage As System.Drawing.Image = System.Drawing.Image.FromStream(oStream)
                oPicture.Image = New System.Drawing.Bitmap(oImage)
            End Using
        End Using
        If oOld IsNot Nothing Then oOld.Dispose()
    End Sub

    Public Shared Function CreateIndicatorObject(ByVal sProgID As String) As CallaRo.CIndicatorBase
        Dim oIndi As CallaRo.CIndicatorBase = Nothing
        Dim sPath As String

        If sProgID.IndexOf(".") < 0 Then
            ' Find first match based on short-form name
            sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
        Else
            ' Find exact match based on long-form name
            sPath = gcolAllIndicatorsPath.Item(sProgID)
        End If

        If Not sPath Is Nothing Then
            oIndi = CType(CreatePlottableObject(sPath, sProgID), CallaRo.CIndicatorBase)

            ' Add the library of CIndicatorObject to the oPlottable so we can use the correct wizard for changing Indicators GUI options.
            If gcolAllIndicatorObjects.ContainsKey(oIndi.Name) Then
                oIndi.Library = gcolAllIndicatorObjects(oIndi.Name).Library
            End If
        End If

        Return oIndi
    End Function

    Public Function CreateVBAPlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean) As CallaRo.CPlottableBase Implements CallaRo.IVotingEngineLib.CreateVBAPlottableObject
        Return CreatePlottableObject(sPath, sProgID, bLoadUserSettings, False, False)
    End Function

    Public Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CallaRo.CIndicatorBase Implements CallaRo.IVotingEngineLib.CreateIndicatorObjectByName
        Dim sProgID As String, sPath As String, oIndi As CallaRo.CIndicatorBase = Nothing

        ' Find name first looking at gcolAllIndicators, so sIndicatorName can be of any case!
        If Not gcolAllIndicators.ContainsKey(sIndicatorName) Then Return Nothing
        sProgID = gcolAllIndicators(sIndicatorName)

        If sProgID.IndexOf(".") < 0 Then
            ' Find first match based on short-form name
            sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
        Else
            ' Find exact match based on long-form name
            sPath = gcolAllIndicatorsPath.Item(sProgID)
        End If

        If Not sPath Is Nothing Then
            ' Create index with required case
            oIndi = CType(CreatePlottableObject(sPath, sProgID), CallaRo.CIndicatorBase)

            ' Add the library of CIndicatorObject to the oPlottable so we can use the correct wizard for changing Indicators GUI options.
            If gcolAllIndicatorObjects.ContainsKey(oIndi.Name) Then
                oIndi.Library = gcolAllIndicatorObjects(oIndi.Name).Library
            End If
        End If

        Return oIndi
    End Function

    Public Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As CallaRo.CSystemBase Implements CallaRo.IVotingEngineLib.CreateSystemObjectByShortName

        Dim sProgID As String, sPath As String, oSystem As CallaRo.CSystemBase = Nothing

        ' Find name first looking at gcolAllSystems, so sSystemShortName can be of any case!
        If Not gcolAllSystems.ContainsKey(sSystemShortName) Then Return Nothing
        sProgID = gcolAllSystems(sSystemShortName)

        If sProgID.IndexOf(".") < 0 Then
            ' Find first match based on short-form name
            sPath = FindPathByClassName(gcolAllSystemsPath, sProgID, sProgID)
        Else
            ' Find exact match based on long-form name
            sPath = gcolAllSystemsPath.Item(sProgID)
        End If

        If Not sPath Is Nothing Then
            ' Create index with required case
            oSystem = CType(CreatePlottableObject(sPath, sProgID), CallaRo.CSystemBase)

            ' Add the library of CIndicatorObject to the oPlottable so we can use the correct wizard for changing Indicators GUI options.
            If gcolAllSystemObjects.ContainsKey(oSystem.Name) Then
                oSystem.Library = gcolAllSystemObjects(oSystem.Name).Library
            End If
        End If

        Return oSystem
    End Function

    Public Shared Function CreateSystemObject(ByVal sProgID As String) As CallaRo.CSystemBase
        Dim oSystem As CallaRo.CSystemBase = Nothing
        Dim sPath As String

        If sProgID.IndexOf(".") < 0 Then
            ' Find first match based on short-form name
            sPath = FindPathByClassName(gcolAllSystemsPath, sProgID, sProgID)
        Else
            ' Find exact match based on long-form name
            sPath = gcolAllSystemsPath.Item(sProgID)
        End If

        If Not sPath Is Nothing Then
            oSystem = CType(CreatePlottableObject(sPath, sProgID), CallaRo.CSystemBase)

            ' Add the library of CIndicatorObject to the oPlottable so we can use the correct wizard for changing Indicators GUI options.
            If gcolAllSystemObjects.ContainsKey(oSystem.ShortName) Then
                oSystem.Library = gcolAllSystemObjects(oSystem.ShortName).Library
            End If
        End If

        Return oSystem
    End Function

    Public Shared Function CreateStopObject(ByVal sProgID As String) As CallaRo.CStopBase
        Dim oStop As CallaRo.CStopBase = Nothing
        Dim sPath As String

        If sProgID.IndexOf(".") < 0 Then
            ' Find first match based on short-form name
            sPath = FindPathByClassName(gcolAllStopsPath, sProgID, sProgID)
        Else
            ' Find exact match based on long-form name
            sPath = gcolAllStopsPath.Item(sProgID)
        End If

        If Not sPath Is Nothing Then
            oStop = CType(CreatePlottableObject(sPath, sProgID), CallaRo.CStopBase)
        End If

        Return oStop
    End Function

    Public Shared Function CreateStrategyBlock(ByVal sProgID As String) As CallaRo.CStrategyBlockBase
        Dim sPath As String = gcolAllStrategyBlocksPath.Item(sProgID)
        Return CreateStrategyBlock(sPath, sProgID)
    End Function

    Public Shared Function CreateStrategyBlock(ByVal sPath As String, ByVal sProgID As String) As CallaRo.CStrategyBlockBase
        sProgID = ProgIDFixup(sProgID, "NSVotingEngine")

        If Not sPath Is Nothing AndAlso (sPath.Length > 0) Then
            Return CType(PelviLix.modTypeLibUtils.CreateDotNetObject(sProgID, sPath, False), CallaRo.CStrategyBlockBase)
        Else
            Return CType(PelviLix.modTypeLibUtils.CreateDotNetObject(sProgID, System.Reflection.Assembly.GetExecutingAssembly().Location, False), CallaRo.CStrategyBlockBase)
        End If
    End Function

    ' (similar to ActiveX instantiation) to ensure that we get the correct version of the VBA Indicator or System objet
    Public Shared Function SafeCreateVBObject(ByVal sPath As String, ByVal sProgID As String) As Object
        ' This is bogus... it should be illegal to re-find and load the objects again and again... for example this could use caching
        ' This really needs to be fixed in the general case -- probably at the ActiveX wrapper level... and in the modules below

        If Not (StrComp(Left(sProgID, gksVBAIndicator.Length), gksVBAIndicator, CompareMethod.Text) <> 0 AndAlso _
           StrComp(Left(sProgID, gksVBAQuickIndicator.Length), gksVBAQuickIndicator, CompareMethod.Text) <> 0 AndAlso _
           StrComp(Left(sProgID, gksVBASystem.Length), gksVBASystem, CompareMethod.Text) <> 0) OrElse _
           StrComp(Left(sProgID, gksVBAStop.Length), gksVBAStop, CompareMethod.Text) = 0 Then

            Return CreatePlottableObject(sPath, sProgID)

        Else

            ' Immediate instantiation does not require a path (although i we move this to ActiveX
            ' wrapper level we live with the fact that we can find the wrong library version here!
            Return PelviLix.modTypeLibUtils.SafeCreateObject(sProgID)

        End If
    End Function

    Friend Shared Function ProgIDFixup(ByVal sProgID As String, ByVal sNameSpace As String) As String
        If InStr(sProgID, "VotingEngine", CompareMethod.Text) > 0 Then
            Dim gsProgID() As String = sProgID.Split(CChar("."))

            If gsProgID.Length > 0 Then
                gsProgID(0) = sNameSpace

                sProgID = Join(gsProgID, ".")
            End If
        End If

        Return sProgID
    End Function

    Private Shared Function FindPathByClassName(ByVal colPlottable As SortedList, ByVal sClassName As String, ByRef sProgId As String) As String
        Dim nIndex As Integer
        Dim sPath As String = Nothing, sSaveProgId As String = sProgId

        sProgId = ""
        sClassName = "." & sClassName
        For nIndex = 0 To colPlottable.Count - 1
            sProgId = CStr(colPlottable.GetKey(nIndex))
            If String.Compare(sProgId, sClassName, True) = 0 Then
                sPath = CStr(colPlottable.GetByIndex(nIndex))
                Return sPath
            ElseIf String.Compare(StrReverse(Left(StrReverse(sProgId), sClassName.Length)), sClassName, True) = 0 Then
                sPath = CStr(colPlottable.GetByIndex(nIndex))
                Return sPath
            End If
        Next

        sProgId = sSaveProgId
        Return Nothing

    End Function

#End Region 'Create Indicators, Stops, Systems and StrategyBlocks


#Region "Class Disposal"
    '*******************************************************************************
    '* Dispose
    '*
    '* Description: Releases all objects
    '*
    '*******************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        ' delete indicator lib
        moIndicatorsLib = Nothing
        moStopsLib = Nothing
        moSystemsLib = Nothing

        ' terminate the remote
        TerminateRemoteChannel()

        ' delete our application objects
        modSDK.TerminateIndicators()

        modSDK.TerminateSystems()

        modSDK.TerminateStops()

        ' Garbage collect
        GC.SuppressFinalize(Me)

    End Sub
#End Region 'Class Disposal

End Class
