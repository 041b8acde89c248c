''' <summary>
''' A Windows Forms tree node that adds a check-box state, stored and returned exactly as set;
''' derived nodes pass their label to TreeNode through the text constructor.
''' </summary>
Public MustInherit Class CNSTreeNodeBase : Inherits System.Windows.Forms.TreeNode

#Region "Public Members"

    Private mnCheckBoxState As enuCheckBoxState

    Public Property CheckBoxState As enuCheckBoxState
        Get
            Return mnCheckBoxState
        End Get
        Set(value As enuCheckBoxState)
            mnCheckBoxState = value
        End Set
    End Property

#End Region

#Region "Constructor and destructor"

    Public Sub New(ByVal text As String)
        MyBase.New(text)
    End Sub

#End Region

End Class
