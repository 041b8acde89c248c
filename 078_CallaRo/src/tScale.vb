' Sequential-layout structure with a fixed GUID holding four Single fields: an origin point plus
' width and height.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Imports System.Windows.Forms


<StructLayout(LayoutKind.Sequential), Guid("02CAF6A7-A404-459A-863F-15BB4F900913")>
Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure
