''' <summary>
''' Describes a library: subclasses supply LibraryID and Name and may override Proprietary (False by
''' default), MenuCategory (Name by default) and InitError (does nothing here). AppPath returns the
''' stored path, or this assembly's file location until a non-empty path is set.
''' </summary>
Public MustInherit Class CLibraryBase
    Public MustOverride ReadOnly Property LibraryID() As Integer
    Public MustOverride ReadOnly Property Name as String
    Public Overridable ReadOnly Property Proprietary As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overridable ReadOnly Property MenuCategory as String
        Get
            Return Name
        End Get
    End Property
    Private msAppPath As String
    Public Property AppPath As String
        Get
            If msAppPath = "" Then
                Return System.Reflection.Assembly.GetExecutingAssembly().Location()
            Else
                Return msAppPath
            End If
        End Get
        Set(sPath As String)
            msAppPath = sPath
        End Set
    End Property

    Public Overridable Sub InitError(sPath As String, sLogFile As String)
        ' override to initialize
    End Sub
End Class
