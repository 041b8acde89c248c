' Loads an assembly from a file path and, given a method name and parameter count, reports which
' parameters of that method carry custom attributes. GetParamterAttributes scans the public
' methods of every type for the first case-insensitive name match with that parameter count and
' passes it to GetParameters, which builds a pipe-separated flag string.
Imports System.Windows.Forms
Imports System.Reflection

Public Class CReadAssembly

    Private moAssembly As [Assembly]

    Friend Sub New(ByVal sAssemblyName As String)
        moAssembly = [Assembly].LoadFrom(sAssemblyName)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no method matches; the first match in type order wins, so same-named
    ''' methods with that parameter count in later types are never examined.
    ''' </summary>
    Friend Function GetParamterAttributes(ByVal sMethod As String, ByVal nParameterNum As Integer) As String
        Dim oTypes() As Type
        Dim oType As Type
        Dim oMethods() As Reflection.MethodInfo
        Dim nIndex As Integer
        Dim sParameters As String

        oTypes = moAssembly.GetTypes
        For Each oType In oTypes
            oMethods = oType.GetMethods()
            For nIndex = 0 To oMethods.Length - 1
                If StrComp(oMethods(nIndex).Name, sMethod, CompareMethod.Text) = 0 Then
                    If oMethods(nIndex).GetParameters().Length = nParameterNum Then
                        sParameters = GetParameters(oMethods(nIndex))
                        Return sParameters
                    End If
                End If
            Next
        Next
        Return Nothing
    End Function

    Private Function GetParameters(ByVal oMethodInfo As [Reflection].MethodInfo) As String
        Dim oParameterInfo() As Reflection.ParameterInfo
        Dim sParameters As String = Nothing
        Dim nCount1 As Integer
        Dim nCount As Integer

        oParameterInfo = oMethodInfo.GetParameters()

        For nCount = 0 To oParameterInfo.Length - 1
            ' Each parameter contributes "1" when it has at least one custom attribute, else "0";
            ' e.g. three parameters with only the second attributed give "0|1|0" once the trailing
            ' pipe is trimmed.
            nCount1 = [Attribute].GetCustomAttributes(oParameterInfo(nCount)).Length
            If nCount1 = 0 Then
                sParameters = sParameters & "0|"
            Else
                sParameters = sParameters & "1|"
            End If

        Next
        ' A method with no parameters leaves sParameters as Nothing, which is returned unchanged,
        ' the same result as no match.
        If Not String.IsNullOrEmpty(sParameters) Then
            sParameters = Left(sParameters, sParameters.Length - 1)
        End If

        Return sParameters

    End Function

End Class
