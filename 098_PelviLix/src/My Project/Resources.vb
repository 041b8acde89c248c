Option Strict Off
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The part's resources: the files of Resources\, embedded in the assembly.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' The cursor shown while a symbol is dragged (a blank placeholder cursor).
        ''' </summary>
        Friend ReadOnly Property FL_DragSymbolCursor() As Byte()
            Get
                Using oStream As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("PelviLix.FL_DragSymbolCursor.cur"), oBytes As New IO.MemoryStream
                    oStream.CopyTo(oBytes)
                    Return oBytes.ToArray()
                End Using
            End Get
        End Property

    End Module

End Namespace
