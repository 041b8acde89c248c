' Reads data-service plugin settings from Components.ini files: one under the application's
' Database folder and one in each subfolder of PLUGINS. GetDataServiceIDs lists every service ID
' that those files declare in their General section. The other public members each take a service
' ID, find the file with a section for it through GetServicePath, and read one key there through a
' typed GetServiceProperty overload. When no file knows the ID, they return the given default. The
' path found last is kept in mosPluginPath and tried first on the next lookup, so repeated reads
' for the same service skip the folder search.
#Region "Imports"
Imports CallaRo


#End Region

''' <summary>
''' Class used to load plugin properties
''' </summary>
''' <remarks></remarks>
<Microsoft.VisualBasic.ComClass("BBB3D27B-60D5-452B-92C5-7EB7027C25A0", "B05E5E75-47DB-4AE3-AF56-14D9B191B371")> _
Public Class CPlugins

    ''' <summary>
    ''' Each Components.ini lists its services in this section: Number Services holds the count, and
    ''' SRV_0, SRV_1 and so on hold the IDs.
    ''' </summary>
    Const COMPONENT_INI_FILE As String = "Components.ini"
    Const INI_SECT_COMPONENTS As String = "General"

    ''' <summary>
    ''' Holds the path of the Components.ini where the last service was found. It starts empty, so
    ''' the first lookup begins at the Database file. When a search fails, it is left holding the
    ''' last path tried.
    ''' </summary>
    Private mosPluginPath As String

    ''' <summary>
    ''' Fills all settings in one call. Each read makes its own GetServicePath lookup, but after the
    ''' first read the cached path answers at once. A service that no file knows gives empty
    ''' strings, False and 0.
    ''' </summary>
    Public Sub GetDataSettings(ByVal sServiceID As String, ByRef sName As String, ByRef bIntraday As Boolean, ByRef bEndOfDay As Boolean, ByRef sObjectEOD As String, ByRef sObjectRT As String, ByRef bDisablePassword As Boolean, ByRef nFuturesIndex As Int32)
        sName = GetServiceProperty(sServiceID, "Name", "")
        bIntraday = GetServiceProperty(sServiceID, "Intraday", False)
        bEndOfDay = GetServiceProperty(sServiceID, "EndOfDay", False)
        sObjectEOD = GetServiceProperty(sServiceID, "ObjectEOD", "")
        sObjectRT = GetServiceProperty(sServiceID, "ObjectRT", "")
        bDisablePassword = GetServiceProperty(sServiceID, "DisablePassword", False)
        nFuturesIndex = GetServiceProperty(sServiceID, "FuturesIndex", 0)
    End Sub

    Public Function GetDataServiceIDs() As String()
        Dim sProgIDs As String
        Dim sPath As String
        Dim sFileName As String
        Dim sPlugIDs As String
        '
        sProgIDs = GetServices(AppPath & "\Database\")
        '
        sPath = AppPath & "\PLUGINS\"
        ' Dir with the Directory attribute returns files as well as folders, hence the GetAttr
        ' test below, and the . and .. entries are skipped. Dir() continues the most recent
        ' search, so no other Dir search may start inside this loop.
        sFileName = Dir(sPath, FileAttribute.Directory)
        '
        While Len(sFileName) > 0
            If sFileName <> "." And sFileName <> ".." Then
                If (GetAttr(sPath & sFileName) And FileAttribute.Directory) = FileAttribute.Directory Then
                    sPlugIDs = GetServices(sPath & sFileName)
                    ' A folder that lists no services returns Nothing, which VB compares equal to
                    ' String.Empty, so it adds nothing. For example, if Database lists A,B and one
                    ' plugin folder lists C, the result is the array A, B, C.
                    If sPlugIDs <> String.Empty Then
                        sProgIDs = sProgIDs & "," & sPlugIDs
                    End If
                End If
            End If

            sFileName = Dir()
        End While
        '
        Return Split(sProgIDs, ",", , CompareMethod.Binary)
    End Function

    ''' <summary>
    ''' Joins the IDs from one folder's Components.ini with commas. For example, Number Services 2
    ''' with SRV_0=A and SRV_1=B gives A,B. With a count of 0, the result is Nothing.
    ''' </summary>
    Private Function GetServices(ByVal sPath As String) As String
        Dim nCount As Int32
        Dim nIndex As Int32
        Dim sServiceIDs As String
        Dim sTemp As String
        '
        sTemp = CIni.LoadStringFromIni(sPath & "\" & COMPONENT_INI_FILE, INI_SECT_COMPONENTS, "Number Services", "0")
        ' The count is converted implicitly from String to Int32, so a non-numeric count raises a
        ' conversion error instead of being treated as 0.
        nCount = sTemp
        '
        For nIndex = 0 To nCount - 1
            '
            sTemp = CIni.LoadStringFromIni(sPath & "\" & COMPONENT_INI_FILE, INI_SECT_COMPONENTS, "SRV_" & nIndex, "")
            If nIndex = 0 Then
                sServiceIDs = sTemp
            Else
                sServiceIDs = sServiceIDs & "," & sTemp
            End If
        Next nIndex
        '
        GetServices = sServiceIDs
    End Function


    ''' <summary>
    ''' A file counts as holding the service when its section for the ID has a non-empty Name. The
    ''' cached file is tried first, then Database\Components.ini, then each PLUGINS subfolder in Dir
    ''' order, and the first match wins. If nothing matches, the return value is never set, so the
    ''' function returns Nothing, which callers treat as not found.
    ''' </summary>
    Private Function GetServicePath(ByVal sServiceID As String) As String
        '
        Dim sName As String
        Dim sPathFile As String
        '

        If Len(mosPluginPath) > 0 Then
            '
            ' Get long if we know where it is
            sName = CIni.LoadStringFromIni(mosPluginPath, sServiceID, "Name", "")
            If Len(sName) > 0 Then
                GetServicePath = mosPluginPath
                Exit Function
            End If
        End If

        '
        mosPluginPath = AppPath & "\Database\Components.ini"
        sName = CIni.LoadStringFromIni(mosPluginPath, sServiceID, "Name", "")
        If Len(sName) > 0 Then
            GetServicePath = mosPluginPath
        Else
            '
            ' Search elsewhere
            mosPluginPath = AppPath & "\PLUGINS\"
            '
            sPathFile = Dir(AppPath & "\PLUGINS\", FileAttribute.Directory)
            '
            While Len(sPathFile) > 0
                If sPathFile <> "." And sPathFile <> ".." Then
                    mosPluginPath = AppPath & "\PLUGINS\" & sPathFile
                    If (GetAttr(mosPluginPath) And FileAttribute.Directory) = FileAttribute.Directory Then
                        mosPluginPath = mosPluginPath & "\" & COMPONENT_INI_FILE
                        sName = CIni.LoadStringFromIni(mosPluginPath, sServiceID, "Name", "")
                        If Len(sName) > 0 Then
                            GetServicePath = mosPluginPath
                            Exit While
                        End If
                    End If
                End If
                sPathFile = Dir()
            End While
        End If
    End Function

    Private Function GetServiceProperty(ByVal sServiceID As String, ByVal sItem As String, ByVal sDefault As String) As String
        Dim sPlugInPath As String
        sPlugInPath = GetServicePath(sServiceID)
        ' Len of Nothing is 0, so for an unknown service the default is returned without reading
        ' any file.
        If Len(sPlugInPath) > 0 Then
            Return CIni.LoadStringFromIni(sPlugInPath, sServiceID, sItem, sDefault)
        Else
            Return sDefault
        End If
    End Function

    Private Function GetServiceProperty(ByVal sServiceID As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
        Dim sPlugInPath As String
        sPlugInPath = GetServicePath(sServiceID)
        If Len(sPlugInPath) > 0 Then
            ' Turning the stored text into True or False is left to CIni.LoadStringBooleanFromIni.
            Return CIni.LoadStringBooleanFromIni(sPlugInPath, sServiceID, sItem, bDefault)
        Else
            Return bDefault
        End If
    End Function

    ''' <summary>
    ''' The value is read as text, with the default's text as fallback, and converted only when
    ''' IsNumeric accepts it. Otherwise, as with abc, the default stays. A fractional value such as
    ''' 2.5 is rounded by the string conversion, here to 2.
    ''' </summary>
    Private Function GetServiceProperty(ByVal sServiceID As String, ByVal sItem As String, ByVal nDefault As Int32) As Int32
        Dim sPlugInPath As String
        Dim sValue As String
        Dim nValue As Int32 = nDefault
        sPlugInPath = GetServicePath(sServiceID)
        If Len(sPlugInPath) > 0 Then
            sValue = CIni.LoadStringFromIni(sPlugInPath, sServiceID, sItem, nDefault.ToString)
            If IsNumeric(sValue) Then
                nValue = sValue
            Else
            End If
        Else
        End If
        Return nValue
    End Function


    Public ReadOnly Property Name(ByVal sServiceID As String) As String
        Get
            ' The named default argument picks the overload: sDefault selects the String one,
            ' bDefault the Boolean one, and nDefault the Int32 one.
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="Name", _
                                      sDefault:="")
        End Get
    End Property

    Public ReadOnly Property Intraday(ByVal sServiceID As String) As Boolean
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="Intraday", _
                                      bDefault:=False)
        End Get
    End Property

    Public ReadOnly Property EndOfDay(ByVal sServiceID As String) As Boolean
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="EndOfDay", _
                                      bDefault:=False)
        End Get
    End Property

    Public ReadOnly Property BatchDownload(ByVal sServiceID As String) As Boolean
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="BatchDownload", _
                                      bDefault:=False)
        End Get
    End Property

    Public ReadOnly Property BatchDownloadSymbol(ByVal sServiceID As String) As Boolean
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="BatchDownloadSymbol", _
                                      bDefault:=False)
        End Get
    End Property

    Public ReadOnly Property ObjectEOD(ByVal sServiceID As String) As String
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                          sItem:="ObjectEOD", _
                                          sDefault:="")
        End Get
    End Property

    Public ReadOnly Property ObjectRT(ByVal sServiceID As String) As String
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="ObjectRT", _
                                      sDefault:="")
        End Get
    End Property

    Public ReadOnly Property LibraryRT(ByVal sServiceID As String) As String
        Get
            ' Reads the key Assembly, not a key named LibraryRT.
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="Assembly", _
                                      sDefault:="")
        End Get
    End Property

    Public ReadOnly Property ObjectBatchDownload(ByVal sServiceID As String) As String
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="ObjectBatchDownload", _
                                      sDefault:="")
        End Get
    End Property

    Public ReadOnly Property DisablePassword(ByVal sServiceID As String) As Boolean
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="DisablePassword", _
                                      bDefault:=False)
        End Get
    End Property

    Public ReadOnly Property FuturesIndex(ByVal sServiceID As String) As Int32
        Get
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="FuturesIndex", _
                                      nDefault:=0)
        End Get
    End Property

    Public ReadOnly Property ProvideContinuousConvertion(ByVal sServiceID As String) As Boolean
        Get
            ' Reads the key HasCONTConvertion, with False when the key or the service is absent.
            Return GetServiceProperty(sServiceID:=sServiceID, _
                                      sItem:="HasCONTConvertion", _
                                      bDefault:=False)
        End Get
    End Property

End Class
