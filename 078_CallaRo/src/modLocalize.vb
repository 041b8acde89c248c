Option Strict Off
Option Explicit On

''' <summary>
''' The program's text lookup: TL returns the text for display with %1, %2 ... replaced by the
''' arguments in order.
''' </summary>
Public Module modLocalize

    Public Function TL(ByVal sText As String, ByVal ParamArray aoArgs() As Object) As String
        Dim sResult As String = sText
        If aoArgs Is Nothing Then Return sResult
        For n As Integer = aoArgs.Length To 1 Step -1
            sResult = sResult.Replace("%" & n, CStr(aoArgs(n - 1)))
        Next
        Return sResult
    End Function

End Module
