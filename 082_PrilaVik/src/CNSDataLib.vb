Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix

''' <summary>
''' Entry point for COM clients. Initialize and InitializeEx fill process-wide globals, and
''' Terminate releases them.
''' </summary>
<Microsoft.VisualBasic.ComClass("1DDA2FA1-24DD-4C17-874A-919FDB1668B9", "71ED9D77-7581-44E5-A4C4-FEABEA7633FF")> Public Class CNSDataLib

#Region "Public Methods"

    ' Initialize module
    Public Sub Initialize(ByVal sAppPath As String, ByVal sDataRootPath As String,
                          ByVal oDPMgr As IOTDPMgr, ByVal oIndiLib As CIndicatorLibBase, ByVal oSignalWatch As IOTSignalWatch)

        ' Initialize globals
        gsPath = sAppPath
        gsRootPath = sDataRootPath
        goDPMgr = oDPMgr
        goIndiLib = oIndiLib
        goSignalWatch = oSignalWatch
        ' The security object is created only once. Repeated Initialize calls reuse it and only
        ' run its Initialize again.
        If goSecurity Is Nothing Then goSecurity = New CSecurity
        goSecurity.Initialize()
        gsDalrizaINI = GetDalrizaIniFile()
        gsOmniDataINI = sAppPath & "\OmniData.INI"

        ' Register with the ThreadPool so we can clean up stuff if terminating
        CThreadPool.Initialize("", 30000)

        ' Initialize VendorUtils library
        modGeneral.InitializeVendorUtils()

        ' Set Dalriza ComputerId
        modGeneral.SetComputerId()

        ' Initialize OptionsDataManager within PelviLix
        Dim oOptionsDM As COptionsDataManager = New COptionsDataManager
        ' The manager is initialized before it is published, so goOptionsDataManager never holds a
        ' manager that is not yet set up.
        oOptionsDM.Initialize(sDataRootPath)
        goOptionsDataManager = oOptionsDM
    End Sub

    ' Initialize module (without historical data manager for use in a viewer) - similar to Initialize but does not create a DHDPMgr (which creates a historical file)
    Public Sub InitializeEx(ByVal sAppPath As String)

        ' Initialize globals
        gsPath = sAppPath
        ' Unlike Initialize, this leaves the root path, DPMgr, indicator library, signal watch,
        ' security and options manager untouched.
        gsDalrizaINI = GetDalrizaIniFile()
        gsOmniDataINI = sAppPath & "\OmniData.INI"

        ' Register with the ThreadPool so we can clean up stuff if terminating
        CThreadPool.Initialize("", 30000)

        ' Initialize VendorUtils library
        modGeneral.InitializeVendorUtils()

    End Sub

    ' Re-Initialize Dalriza Security component (sets altered license options in INI files)
    Public Sub ReInitialize()
        ' Does nothing until Initialize has created the security object, for example after only
        ' InitializeEx.
        If goSecurity IsNot Nothing Then goSecurity.Initialize()
    End Sub

    ' Terminate module
    Public Sub Terminate()
        ' The worker pool is stopped first, then the globals are released.
        CThreadPool.Terminate()
        TerminateGlobals()
    End Sub

    ' Initialize error module
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, ByVal bSilentReport As Boolean)
        modOTError.SilentReport = bSilentReport
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    ' Check whether an error occurred
    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred()
    End Function

    ' Reset error status in module
    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

    ' Test error handling
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Using a message box WON'T work because the error was probably raised within a WEB function (in a worker thread). The UI connects to the PrilaVik using GUIDs, NOT the GUI components!
        Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CLoadSaveLib.TestErrorHandling", "Testing error handling")
    End Sub

    ''' <summary>
    ''' These properties only front globals, so every instance of this class in the process shares
    ''' the same values.
    ''' </summary>
    Public Property ServerScans() As Boolean
        Get
            Return gbServerScans
        End Get
        Set(ByVal bServerScans As Boolean)
            gbServerScans = bServerScans
        End Set
    End Property

    Public Property AppWindow() As IntPtr
        Get
            Return gnAppWindow
        End Get
        Set(ByVal value As IntPtr)
            gnAppWindow = value
        End Set
    End Property

    Public Property FLAppWindow() As IntPtr
        Get
            Return gnFLAppWindow
        End Get
        Set(ByVal value As IntPtr)
            gnFLAppWindow = value
        End Set
    End Property

#End Region
    Public Property GroupsManager() As CCustomGroupManager
        Get
            Return goGroupsManager
        End Get
        Set(value As CCustomGroupManager)
            goGroupsManager = value
        End Set
    End Property
End Class
