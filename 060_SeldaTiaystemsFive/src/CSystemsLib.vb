#Region " Namespaces "

Imports System.Runtime.InteropServices

#End Region

''' <summary>
''' The entry point for the DLL.
''' </summary>
''' <remarks></remarks>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

#Region " Public members "

    ''' <summary> Unique ID of the library. </summary>
    ''' <returns> Unique ID of the library. </returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Fixed value that the base class exposes as this library's ID.
            Return 244
        End Get
    End Property

    ''' <summary> Name of the library. </summary>
    ''' <returns> Library name. </returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Chart Pattern Systems 5.0"
        End Get
    End Property

    ''' <summary> Menu category in which library will be displayed. </summary>
    ''' <returns> Menu category.</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            ' Matches the "CPS5:" prefix used in this library's system names.
            Return "CPS"
        End Get
    End Property

#End Region

End Class
