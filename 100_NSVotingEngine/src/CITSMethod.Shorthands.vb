''' <summary>
''' The rest of the ITS method as the portfolio simulation's tables call it (in no folder of this
''' part, written for this project from its callers): a parameter's value in the tables' "Min"
''' column (the range minimum), the enabled flag set from the methods table, and saving and
''' compiling without arguments (as the automatic runs save and compile it: forced, keeping the
''' strategies' settings; a full compile).
''' </summary>
Partial Public Class CITSMethod

    Public ReadOnly Property Parameter(ByVal nIndex As Integer) As Single
        Get
            Return ParameterMinValue(nIndex)
        End Get
    End Property

    Public Sub SetParameter(ByVal nIndex As Integer, ByVal fValue As Single)
        SetParameterMinValue(nIndex, fValue)
    End Sub

    Public Sub SetEnabled(ByVal bEnabled As Boolean)
        Enabled = bEnabled
    End Sub

    Public Sub Save()
        Save(True, True)
    End Sub

    Public Function Compile() As Boolean
        Dim sCompileErrors As String = Nothing
        Return Compile(True, sCompileErrors)
    End Function

End Class
