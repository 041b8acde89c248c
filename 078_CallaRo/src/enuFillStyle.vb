' Two fill styles, transparent 1 and opaque 2; zero matches neither.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("EE55F7A5-1DB4-4377-BEE7-500EE37203BE")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum
