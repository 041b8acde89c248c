Option Strict Off
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The part's resources, written for this project: the pictures of the trade manager's expand
    ''' and collapse button, blank placeholder images (the pictures are in no folder).
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property Expand() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property Collapse() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(16, 16)
            End Get
        End Property

    End Module

End Namespace
