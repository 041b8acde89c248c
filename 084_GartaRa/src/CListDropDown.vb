''' <summary>
''' The item list of a parameter shown as a drop-down: the texts in the order of their values
''' (0, 1, 2 ...), as InitializeParameterDisplaySettings takes them.
''' </summary>
Public Class CListDropDown
    Public Shared Function MakeListString(ByVal asItems() As String) As String()
        Return CType(asItems.Clone(), String())
    End Function
End Class
