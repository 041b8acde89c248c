Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("EAFE015C-DF3E-47F7-8BDD-139C8F4AE414")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' The numbers follow on implicitly: Invalid 0, Base 1, Counter 2, NotPresent 3.
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
End Enum
