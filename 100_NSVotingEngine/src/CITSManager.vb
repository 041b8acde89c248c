Option Strict On
Option Explicit On

Imports System.IO
Imports PelviLix
Imports PelviLix.modUtilityMain

''' <summary>
''' The trading methods (CITSMethod) of the program and the simulation methods they allocate with.
''' In no folder of this part: written for this project from its callers (the ITS editor, the method
''' editor, CEquity). The methods are the ITS folder's *.its.txt files and the profile's own ones;
''' which are enabled, the default method and the portfolio-simulation column setting are the
''' profile's. AllocationMethods lists the simulation methods (CSimulationMethodBase) of this
''' assembly and of the plug-ins, one object each.
''' </summary>
Public Class CITSManager

    Private Shared moInstance As CITSManager
    Private ReadOnly mcolMethods As New List(Of CITSMethod)
    Private mcolAllocationMethods As List(Of CSimulationMethodBase)

    Public Shared ReadOnly Property Instance() As CITSManager
        Get
            If moInstance Is Nothing Then
                moInstance = New CITSManager
                moInstance.LoadMethods()
            End If
            Return moInstance
        End Get
    End Property

    Public ReadOnly Property ProductName() As String
        Get
            Return "ITS"
        End Get
    End Property

    ''' <summary>The folder of the methods' files, ending in a backslash</summary>
    Public ReadOnly Property ITSPath() As String
        Get
            Return modAppUtils.UserAppPath & "\" & ProductName & "\"
        End Get
    End Property

    Public ReadOnly Property AllocationMethods() As List(Of CSimulationMethodBase)
        Get
            If mcolAllocationMethods Is Nothing Then mcolAllocationMethods = FindAllocationMethods()
            Return mcolAllocationMethods
        End Get
    End Property

    ' One object of each simulation method class: this assembly's and the plug-ins' (where the
    ' strategy engine loads them from)
    Private Shared Function FindAllocationMethods() As List(Of CSimulationMethodBase)
        Dim colMethods As New List(Of CSimulationMethodBase)
        Dim colFiles As New List(Of String) From {Reflection.Assembly.GetExecutingAssembly().Location}
        For Each sDir As String In {modAppUtils.AppPath & "\Plugins", modAppUtils.UserAppPath & "\SDK"}
            If Directory.Exists(sDir) Then colFiles.AddRange(Directory.GetFiles(sDir, "*.nsl*").Where(Function(s) s.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) OrElse s.EndsWith(".nsl", StringComparison.OrdinalIgnoreCase)))
        Next
        For Each sFile As String In colFiles.Distinct(StringComparer.OrdinalIgnoreCase)
            Dim asProgIDs() As String = Nothing
            Dim nCount As Short
            Try
                If Not modTypeLibUtils.GetObjectsByBaseTypeNET(sFile, GetType(CSimulationMethodBase), asProgIDs, nCount) Then Continue For
                For n As Integer = 0 To nCount - 1
                    colMethods.Add(CType(modTypeLibUtils.CreateDotNetObject(asProgIDs(n), sFile, False), CSimulationMethodBase))
                Next
            Catch ex As Exception
                CallaRo.modOTError.Log("ITS: simulation methods of {0} not loaded: {1}", sFile, ex.Message)
            End Try
        Next
        Return colMethods
    End Function

    Private Sub LoadMethods()
        mcolMethods.Clear()
        If Directory.Exists(ITSPath) Then
            For Each sFile As String In Directory.GetFiles(ITSPath, "*.its.txt")
                Dim oMethod As New CITSMethod
                If oMethod.Load(sFile) Then mcolMethods.Add(oMethod)
            Next
        End If
        If goProfileIni IsNot Nothing Then
            For Each sName As String In CEquity.GetProfileMethodsNames(goProfileIni)
                If MethodExists(sName) Then Continue For
                Dim oMethod As New CITSMethod
                oMethod.Name = sName
                If oMethod.LoadFromProfile() Then mcolMethods.Add(oMethod)
            Next
            CEquity.LoadMethodsEnabledFlags(goProfileIni, mcolMethods)
        End If
    End Sub

    Public ReadOnly Property Methods() As IList(Of CITSMethod)
        Get
            Return mcolMethods
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal sName As String) As CITSMethod
        Get
            Dim oMethod As CITSMethod = Nothing
            TryGetMethod(sName, oMethod)
            Return oMethod
        End Get
    End Property

    Public Function TryGetMethod(ByVal sName As String, ByRef oMethod As CITSMethod) As Boolean
        oMethod = mcolMethods.FirstOrDefault(Function(o) String.Compare(o.Name, sName, True) = 0)
        Return oMethod IsNot Nothing
    End Function

    Public Function MethodExists(ByVal sName As String) As Boolean
        Dim oMethod As CITSMethod = Nothing
        Return TryGetMethod(sName, oMethod)
    End Function

    ''' <summary>Adds a method (one of that name is replaced)</summary>
    Public Sub AddMethod(ByVal oMethod As CITSMethod)
        Dim oOld As CITSMethod = Nothing
        If TryGetMethod(oMethod.Name, oOld) Then mcolMethods.Remove(oOld)
        mcolMethods.Add(oMethod)
    End Sub

    ''' <summary>Removes a method with its file, or its definition where the profile holds it</summary>
    Public Sub RemoveMethod(ByVal sName As String)
        Dim oMethod As CITSMethod = Nothing
        If Not TryGetMethod(sName, oMethod) Then Return
        mcolMethods.Remove(oMethod)
        If oMethod.IsProfileCustom Then
            CEquity.DeleteMethodDefinitionFromProfile(oMethod.Name)
        ElseIf File.Exists(oMethod.FileName) Then
            File.Delete(oMethod.FileName)
        End If
        oMethod.CleanupVBA()
        oMethod.Dispose()
    End Sub

    Public Sub EnableMethod(ByVal sName As String, ByVal bEnabled As Boolean)
        Dim oMethod As CITSMethod = Nothing
        If TryGetMethod(sName, oMethod) Then oMethod.Enabled = bEnabled
    End Sub

    ''' <summary>The profile's default method</summary>
    Public Property DefaultMethod() As String
        Get
            If goProfileIni Is Nothing Then Return String.Empty
            Return goProfileIni.LoadData(ProductName, "DefaultMethod", String.Empty)
        End Get
        Set(ByVal value As String)
            If goProfileIni IsNot Nothing Then goProfileIni.SaveData(ProductName, "DefaultMethod", value)
        End Set
    End Property

    ''' <summary>Whether the portfolio simulation's trades fill the focus list's ATM columns (a profile setting)</summary>
    Public Property UsePortSimTradesInATColumns() As Boolean
        Get
            If goProfileIni Is Nothing Then Return False
            Return goProfileIni.LoadData(ProductName, "UsePortSimTradesInATColumns", False)
        End Get
        Set(ByVal value As Boolean)
            If goProfileIni IsNot Nothing Then goProfileIni.SaveData(ProductName, "UsePortSimTradesInATColumns", value)
        End Set
    End Property

    ''' <summary>Stores which methods the profile has enabled</summary>
    Public Sub SaveSettings()
        If goProfileIni IsNot Nothing Then CEquity.SaveMethodsEnabledFlags(goProfileIni, mcolMethods)
    End Sub

End Class
