Option Explicit On

Imports CallaRo

' Written for this project: the SDK wrapper's maker, which 100's plug-in loader (modSDK's
' AddSDKWrapper) calls for each indicator of the user's SDK folder, in no file. For an indicator it
' writes a script function under the indicator's short name, taking its parameters, that creates
' the indicator through the strategy engine (goIVotingEngineLib) and returns its long values on the
' script's symbol; modSDKWrapper joins the functions into one module and compiles it.
Public Class CCreateWrapper

    Private Shared moInstance As CCreateWrapper
    Private moIndicator As CIndicatorBase
    Private msProgID As String
    Private moWrapper As CWrapper

    Public Shared Function GetInstance() As CCreateWrapper
        If moInstance Is Nothing Then moInstance = New CCreateWrapper
        Return moInstance
    End Function

    Public Sub Init(ByVal oIndicator As CIndicatorBase, ByVal sProgID As String)
        moIndicator = oIndicator
        msProgID = sProgID
        moWrapper = Nothing
    End Sub

    Public Sub GenerateWrapper()
        Dim asParams As New List(Of String)
        Dim sCode As New System.Text.StringBuilder

        For n As Integer = 0 To moIndicator.NumParameters - 1
            asParams.Add("ByVal " & CIDE.ScriptNameFix(moIndicator.ParameterName(n)) & "_" & n & " As Single")
        Next
        sCode.AppendLine("' " & msProgID)
        sCode.AppendLine("Public Function " & CIDE.ScriptNameFix(moIndicator.ShortName) & "(" & String.Join(", ", asParams) & ") As Single()")
        sCode.AppendLine("    Dim oIndicator As CIndicatorBase = goIVotingEngineLib.CreateIndicatorObjectByName(""" & moIndicator.Name.Replace("""", """""") & """)")
        sCode.AppendLine("    Dim afLong() As Single = Nothing, afShort() As Single = Nothing")
        sCode.AppendLine("    If oIndicator Is Nothing Then Return Nothing")
        For n As Integer = 0 To moIndicator.NumParameters - 1
            sCode.AppendLine("    oIndicator.ParameterValue(" & n & ") = " & CIDE.ScriptNameFix(moIndicator.ParameterName(n)) & "_" & n)
        Next
        sCode.AppendLine("    If Not oIndicator.GetEntryFilterData(SymbolData, New CIndicatorLib, afLong, afShort, False) Then Return Nothing")
        sCode.AppendLine("    Return afLong")
        sCode.AppendLine("End Function")
        moWrapper = New CWrapper(sCode.ToString)
    End Sub

    Public ReadOnly Property GetWrapper() As CWrapper
        Get
            Return moWrapper
        End Get
    End Property

End Class

''' <summary>
''' The code of one indicator's wrapper function; modSDKWrapper.AddToModule takes it as its text.
''' </summary>
Public Class CWrapper

    Public ReadOnly Code As String

    Public Sub New(ByVal sCode As String)
        Code = sCode
    End Sub

    Public Shared Widening Operator CType(ByVal oWrapper As CWrapper) As String
        Return If(oWrapper Is Nothing, "", oWrapper.Code)
    End Operator

End Class
