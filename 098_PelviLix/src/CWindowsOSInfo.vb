' Reads the Windows version once, when an instance is constructed, by calling GetVersionEx from
' kernel32, and caches the results in fields that the read-only properties return. GetOSVersion
' fills the numeric and text fields through ByRef arguments and classifies them into an
' enuOSVersion value. GetOSVersionName then turns that value and the same numbers into a display
' string with the service pack and build appended. Any exception during construction replaces the
' description with the exception message, and the other fields keep whatever was filled before the
' failure.
Imports System.Runtime.InteropServices

'*******************************************************************************
' API version info structure.
'*******************************************************************************
Public Class CWindowsOSInfo

    '*******************************************************************************
    ' NT/2K/XP/CE version info structure.
    '*******************************************************************************
    Private Structure OSVERSIONINFOEX
        ''' <summary>
        ''' Field order and sizes must match the native layout exactly, because the structure is
        ''' passed by reference to the API and filled in place.
        ''' </summary>
        Public dwOSVersionInfoSize As Integer           ' Used to tell the API the size of the object being passed.
        Public dwMajorVersion As Integer                ' Major OS version number.
        Public dwMinorVersion As Integer                ' Minor OS version number.
        Public dwBuildNumber As Integer                 ' OS Build Number
        Public dwPlatformId As Integer                  ' OS Platform ID.
        ''' <summary>
        ''' Marshaled as a fixed inline buffer of 128 characters, which keeps the structure's size
        ''' fixed for Marshal.SizeOf.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
        Public szCSDVersion As String                   ' Service pack version.
        Public wServicePackMajor As Short               ' Major service pack version number.
        Public wServicePackMinor As Short               ' minor service pack version number.
        ''' <summary>
        ''' Bit flags; GetOSVersionName tests VER_SUITE_PERSONAL in this value to tell XP Home from
        ''' Professional.
        ''' </summary>
        Public wSuiteMask As Short                      ' suite mask.
        Public wProductType As Byte                     ' product type.
        Public wReserved As Byte                        ' reserved data.
    End Structure

    '*******************************************************************************
    ' 95/98/Me version info structure.
    '*******************************************************************************
    Private Structure OSVERSIONINFO
        ''' <summary>
        ''' Only the marshaled size of this structure is used: the retry in GetOSVersion passes this
        ''' smaller size while still handing over the extended structure, whose leading fields have
        ''' the same layout.
        ''' </summary>
        Public dwOSVersionInfoSize As Integer           ' Used to tell the API the size of the object being passed.
        Public dwMajorVersion As Integer                ' Major OS version number.
        Public dwMinorVersion As Integer                ' Minor OS version number.
        Public dwBuildNumber As Integer                 ' OS Build Number
        Public dwPlatformId As Integer                  ' OS Platform ID.
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
        Public szCSDVersion As String                   ' Service pack version.
    End Structure


    '*******************************************************************************
    ' The version of the OS.
    '*******************************************************************************
    Private Const VER_PLATFORM_WIN32s As Short = 0
    ''' <summary>
    ''' Compared against dwPlatformId; GetOSVersion handles platform 0 together with platform 2.
    ''' </summary>
    Private Const VER_PLATFORM_WIN32_WINDOWS As Short = 1
    Private Const VER_PLATFORM_WIN32_NT As Short = 2

    ''' <summary>
    ''' When this bit is set in the suite mask, the XP name ends in "Home" instead of
    ''' "Professional".
    ''' </summary>
    Private Const VER_SUITE_PERSONAL As Short = &H200
    '*******************************************************************************
    ' The product type on the OS.
    '*******************************************************************************
    Private Enum enuOSProductType
        ''' <summary>
        ''' enuUnknown is used whenever the extended call failed or wProductType is none of 1, 2 or
        ''' 3.
        ''' </summary>
        enuUnknown
        enuWorkStation
        enuDomainController
        enuServer
    End Enum

    ' constants to test for on different platforms.
    Private Const VER_NT_WORKSTATION As Integer = 1
    Private Const VER_NT_DOMAIN_CONTROLLER As Integer = 2
    Private Const VER_NT_SERVER As Integer = 3

    '*******************************************************************************
    ' Get version information.
    '*******************************************************************************
    <DllImport("kernel32.Dll", EntryPoint:="GetVersionEx")>
    Private Shared Function GetVersionEx(ByRef oVersionInfo As OSVERSIONINFOEX) As Short
    End Function
    '*******************************************************************************
    ' Most important information from our API call.
    '*******************************************************************************
    Private msDescription As String = "", msServicePack As String = ""
    ''' <summary>
    ''' These defaults mean a failed query reads as the error value, with zero version numbers and
    ''' empty strings.
    ''' </summary>
    Private mnOSVersion As enuOSVersion = enuOSVersion.enuOSVersionError
    ''' <summary>
    ''' Filled through ByRef by GetOSVersion during construction; GetOSVersionName reads them
    ''' afterwards.
    ''' </summary>
    Private mnPlatformID, mnMajorVersion, mnMinorVersion, mnBuildNumber As Integer
    Private mnSuiteMask As Short
    Private mnProductType As enuOSProductType

    '*******************************************************************************
    '  The OS.
    '*******************************************************************************
    <System.Runtime.InteropServices.Guid("F747AD6E-E0DA-4B6D-AF12-5708AE77D078")>
    Public Enum enuOSVersion
        enuOSVersionError
        enuOSVersionWin95
        enuOSVersionWin98
        enuOSVersionWinMe
        enuOSVersionWinNT351
        enuOSVersionWinNT40
        enuOSVersionWin2000
        enuOSVersionWin2000AdvancedServer
        enuOSVersionWin2003Server
        enuOSVersionWinXP
        enuOSVersionWinXP64
        enuOSVersionWinLonghorn
        enuOSVersionWinVista
        enuOSVersionWinNTx
        enuOSVersionWin9x
        enuOSVersionWin32s
    End Enum


    '*******************************************************************************
    '
    '*******************************************************************************
    Public Sub New()
        ' The two calls must run in this order, because GetOSVersionName reads the fields that
        ' GetOSVersion fills.
        Try
            ' get the OSversion.
            mnOSVersion = GetOSVersion(mnPlatformID, mnMajorVersion, mnMinorVersion, mnBuildNumber, mnSuiteMask, mnProductType, msServicePack)
            ' get the string value.
            msDescription = GetOSVersionName(mnOSVersion, mnPlatformID, mnMajorVersion, mnMinorVersion, mnBuildNumber, mnSuiteMask, mnProductType, msServicePack)
        Catch ex As Exception
            ' return exception message... ugly, but effective.
            msDescription = ex.Message
        End Try
    End Sub
    '*******************************************************************************
    '
    '*******************************************************************************
    Public ReadOnly Property Description() As String
        Get
            ' Holds either the composed name or an exception message from construction.
            Return msDescription
        End Get
    End Property

    '*******************************************************************************
    '
    '*******************************************************************************
    Public ReadOnly Property ServicePack() As String
        Get
            ' The szCSDVersion text as reported by the API, or empty if the query failed.
            Return msServicePack
        End Get
    End Property


    '*******************************************************************************
    '
    '*******************************************************************************
    Public ReadOnly Property MajorVersion() As Integer
        Get
            ' Raw value from the API; stays 0 if the query failed.
            Return mnMajorVersion
        End Get
    End Property


    '*******************************************************************************
    '
    '*******************************************************************************
    Public ReadOnly Property MinorVersion() As Integer
        Get
            ' Raw value from the API; stays 0 if the query failed.
            Return mnMinorVersion
        End Get
    End Property

    '*******************************************************************************
    Public ReadOnly Property OSVersion() As enuOSVersion
        Get
            Return mnOSVersion
        End Get
    End Property


    '*******************************************************************************
    '
    '*******************************************************************************
    Private Function GetOSVersionName(ByVal nOSVersion As enuOSVersion, ByVal nPlatformID As Integer, ByVal nMajorVersion As Integer, ByVal nMinorVersion As Integer, ByVal nBuildNumber As Integer, ByVal nSuiteMask As Short, ByVal nProductType As enuOSProductType, ByVal sServicePack As String) As String
        ' The enum picks the base name, then ", " plus the service pack and " (build)" are
        ' appended. Example: enuOSVersionWinNTx with platform 2, version 10.0, build 19045 and no
        ' service pack gives "Windows NTx (2; 10, 0) (19045)". If both API calls failed, the
        ' result is "Unknown OS: (0; 0, 0) (0)".
        Dim sName As String

        ' OS Version/
        Select Case nOSVersion
            Case enuOSVersion.enuOSVersionWin95
                sName = "Windows 95"
            Case enuOSVersion.enuOSVersionWin98
                sName = "Windows 98"
            Case enuOSVersion.enuOSVersionWinMe
                sName = "Windows ME"
            Case enuOSVersion.enuOSVersionWinNT351
                sName = "Windows NT 3.51"
            Case enuOSVersion.enuOSVersionWinNT40
                sName = "Windows NT 4.0"
            Case enuOSVersion.enuOSVersionWin32s
                sName = "Win32s"
            Case enuOSVersion.enuOSVersionWin2000
                sName = "Windows 2000"
            Case enuOSVersion.enuOSVersionWin2000AdvancedServer
                sName = "Windows 2000 Advanced Server"
            Case enuOSVersion.enuOSVersionWin2003Server
                sName = "Windows 2003 Server"
            Case enuOSVersion.enuOSVersionWinXP
                ' IIf evaluates both strings and returns an Object, which is then concatenated as
                ' text.
                sName = "Windows XP " + IIf((nSuiteMask And VER_SUITE_PERSONAL) <> 0, "Home", "Professional")
            Case enuOSVersion.enuOSVersionWinXP64
                sName = "Windows XP Professional x64-bit"
            Case enuOSVersion.enuOSVersionWinLonghorn
                sName = "Windows Server Longhorn"
            Case enuOSVersion.enuOSVersionWinVista
                sName = "Windows Vista"
            Case enuOSVersion.enuOSVersionWinNTx
                sName = "Windows NTx (" + Format(nPlatformID) + "; " + Format(nMajorVersion) + ", " + Format(nMinorVersion) + ")"
            Case enuOSVersion.enuOSVersionWin9x
                sName = "Windows 9x (" + Format(nPlatformID) + "; " + Format(nMajorVersion) + ", " + Format(nMinorVersion) + ")"
            Case enuOSVersion.enuOSVersionError
                sName = "Unknown OS: (" + Format(nPlatformID) + "; " + Format(nMajorVersion) + ", " + Format(nMinorVersion) + ")"
            Case Else
                ' Reached only for a value outside the declared enum members.
                sName = "Unknown OS: (" + Format(nPlatformID) + "; " + Format(nMajorVersion) + ", " + Format(nMinorVersion) + ") (unknown enum)"
        End Select

        ' service pack.
        If sServicePack.Length > 0 Then sName = sName + ", " + sServicePack

        ' build.
        sName = sName + " (" + Format(nBuildNumber) + ")"

        Return sName
    End Function


    '*******************************************************************************
    ' Get the OS Version.
    '*******************************************************************************
    Private Function GetOSVersion(ByRef nPlatformID As Integer, ByRef nMajorVersion As Integer, ByRef nMinorVersion As Integer, ByRef nBuildNumber As Integer, ByRef nSuiteMask As Short, ByRef nProductType As enuOSProductType, ByRef sServicePack As String) As enuOSVersion
        ' bExtended becomes True only when the first, extended call succeeds, and it decides
        ' whether the suite mask and product type are used.
        Dim bExtended As Boolean
        Dim nOSVersion As enuOSVersion
        Dim oOSVerInfo As New OSVERSIONINFOEX
        Dim oCEOSVerInfo As New OSVERSIONINFO

        ' default to an error.
        nOSVersion = enuOSVersion.enuOSVersionError

        ' get the primary version info.
        oOSVerInfo.dwOSVersionInfoSize = Marshal.SizeOf(oOSVerInfo)

        ' default to using version info.
        If GetVersionEx(oOSVerInfo) = 0 Then
            ' try again - maybe an older version?
            oOSVerInfo.dwOSVersionInfoSize = Marshal.SizeOf(oCEOSVerInfo)
            ' The retry passes the same extended structure with the smaller size, so only the
            ' leading fields are filled. If this call also fails, the function returns the default
            ' value 0, enuOSVersionError, and leaves every ByRef output unchanged.
            If GetVersionEx(oOSVerInfo) = 0 Then
                Exit Function
            End If
        Else
            bExtended = True
        End If

        ' get the version number and service pack.
        nMajorVersion = oOSVerInfo.dwMajorVersion
        nMinorVersion = oOSVerInfo.dwMinorVersion
        ' Keeps only the low 16 bits; for example 70000 (0x11170) becomes 4464 (0x1170).
        nBuildNumber = oOSVerInfo.dwBuildNumber And &HFFFF
        sServicePack = oOSVerInfo.szCSDVersion

        ' these members (nSuiteMask and nProductType) are only valid on
        ' Windows XP+ systems... (I'm not sure about 9x/ME...)
        If bExtended Then
            ' get the advanced values.
            nSuiteMask = oOSVerInfo.wSuiteMask

            ' Maps the values 1, 2 and 3 to the enum; any other byte, including 0, gives
            ' enuUnknown.
            Select Case oOSVerInfo.wProductType
                Case VER_NT_WORKSTATION
                    nProductType = enuOSProductType.enuWorkStation
                Case VER_NT_DOMAIN_CONTROLLER
                    nProductType = enuOSProductType.enuDomainController
                Case VER_NT_SERVER
                    nProductType = enuOSProductType.enuServer
                Case Else
                    nProductType = enuOSProductType.enuUnknown
            End Select
        Else
            ' Without the extended call these fields carry no reported data, so they are set to
            ' neutral values.
            nSuiteMask = 0
            nProductType = enuOSProductType.enuUnknown
        End If

        ' Determine the max OS
        ' Windows 5.0 is 2000
        ' Windows 5.1 is XP
        ' Windows 5.2 is 2003 Server and now XPx64... stupid.
        Select Case oOSVerInfo.dwPlatformId
            ' Platform 0 is classified by the same major and minor version rules as NT; a platform
            ' ID other than 0, 1 or 2 leaves the result as enuOSVersionError.
            Case VER_PLATFORM_WIN32_NT, VER_PLATFORM_WIN32s ' NT, 200x and XP
                Select Case nMajorVersion
                    Case 3
                        nOSVersion = enuOSVersion.enuOSVersionWinNT351
                    Case 4
                        nOSVersion = enuOSVersion.enuOSVersionWinNT40
                    ' Within major version 5, the product type separates workstations from
                    ' servers: 5.0 gives Windows 2000 only for a workstation and Advanced Server
                    ' otherwise, and 5.2 gives XP x64 for a workstation and 2003 Server otherwise.
                    Case 5
                        Select Case nMinorVersion
                            Case 0
                                ' Windows 2000
                                If (oOSVerInfo.wProductType = VER_NT_WORKSTATION) Then
                                    nOSVersion = enuOSVersion.enuOSVersionWin2000
                                Else
                                    nOSVersion = enuOSVersion.enuOSVersionWin2000AdvancedServer
                                End If
                            Case 1
                                ' XP
                                nOSVersion = enuOSVersion.enuOSVersionWinXP
                            Case 2
                                ' 2003/XPx64
                                If (oOSVerInfo.wProductType = VER_NT_WORKSTATION) Then
                                    nOSVersion = enuOSVersion.enuOSVersionWinXP64
                                Else
                                    nOSVersion = enuOSVersion.enuOSVersionWin2003Server
                                End If
                            Case Else
                                ' unknown
                                nOSVersion = enuOSVersion.enuOSVersionWinNTx
                        End Select
                    ' Only 6.0 is named, as Vista for a workstation and Longhorn otherwise; 6.1
                    ' and higher minors fall back to enuOSVersionWinNTx, as does any major version
                    ' above 6.
                    Case 6
                        Select Case nMinorVersion
                            Case 0
                                ' Windows Longhorn 
                                If (oOSVerInfo.wProductType = VER_NT_WORKSTATION) Then
                                    nOSVersion = enuOSVersion.enuOSVersionWinVista
                                Else
                                    nOSVersion = enuOSVersion.enuOSVersionWinLonghorn
                                End If
                            Case Else
                                ' unknown
                                nOSVersion = enuOSVersion.enuOSVersionWinNTx
                        End Select
                    Case Else
                        ' unknown
                        nOSVersion = enuOSVersion.enuOSVersionWinNTx
                End Select
            ' Examples: 4.0 gives Win95, 4.10 gives Win98, and 4.90 or any major above 4 gives
            ' WinMe. A value in between, such as 4.50, gives Win9x, and a major of 3 with minor 0
            ' also reads as Win95.
            Case VER_PLATFORM_WIN32_WINDOWS ' 9x/ME
                'Win4 9x/ME
                If nMajorVersion <= 4 And nMinorVersion <= 0 Then
                    ' win95.
                    nOSVersion = enuOSVersion.enuOSVersionWin95
                ElseIf nMajorVersion = 4 And nMinorVersion = 10 Then
                    ' win98
                    nOSVersion = enuOSVersion.enuOSVersionWin98
                ElseIf (nMajorVersion = 4 And nMinorVersion >= 90) Or (nMajorVersion > 4) Then
                    ' WinMe
                    nOSVersion = enuOSVersion.enuOSVersionWinMe
                Else
                    ' unknown
                    nOSVersion = enuOSVersion.enuOSVersionWin9x
                End If
        End Select

        Return nOSVersion
    End Function
End Class
'*******************************************************************************
' End of file.
'*******************************************************************************
