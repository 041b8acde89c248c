''' <summary>
''' Tree node for a CSymbolList that keeps a reference to it; its text is the list name followed by
''' 2000 spaces, set through the write-only SetText.
''' </summary>
Public Class CNSTreeNodeSymbolList
    Inherits CNSTreeNodeBase

    Public Sub New(oSymbolList As CSymbolList)
        MyBase.New("")

        SetText = oSymbolList.ListName
        SymbolList = oSymbolList
    End Sub

    Public Property SymbolList As CSymbolList

    Public WriteOnly Property SetText As String
        Set(value As String)
            MyBase.Text = value & New String(" "c, 2000)
        End Set
    End Property
End Class
