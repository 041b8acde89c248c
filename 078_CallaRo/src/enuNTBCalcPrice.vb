' Zero is invalid; Close 1, HighLow 2 and OpenHighLowClose 3 follow implicitly.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("FA706C9D-45E2-4E11-AB12-8347C793DCEF")> _
Public Enum enuNTBCalcPrice
    enuInvalid = 0
    enuClose
    enuHighLow
    enuOpenHighLowClose
End Enum
