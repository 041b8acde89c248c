' Defines four values, 0 to 3, followed by alias names that each reuse one of them. The Guid
' attribute fixes the COM identifier of the type.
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
    ''' <summary>
    ''' Aliases hold the same numbers as their targets. USD and Base are both 1, and NotSet and None
    ''' are both 0, which is equal to an unset variable.
    ''' </summary>
    Base = enuGlobalCurrencyBase
    Counter = enuGlobalCurrencyCounter
    Cross = enuGlobalCurrencyNotPresent
    DefaultCurrentPrimarySymbol = enuGlobalCurrencyBase
    enuAC2C = enuGlobalCurrencyCounter
    enuC2AC = enuGlobalCurrencyBase
    FC = enuGlobalCurrencyNotPresent
    knCurrencyIndicatorGlobalCurrencyIs1stLeg = enuGlobalCurrencyBase
    knCurrencyIndicatorGlobalCurrencyNot1stLeg = enuGlobalCurrencyCounter
    knCurrencyIndicatorNotGlobal = enuGlobalCurrencyNotPresent
    None = enuInvalid
    NotSet = enuInvalid
    NotUSD = enuGlobalCurrencyNotPresent
    OtherCurrentPrimarySymbol = enuGlobalCurrencyCounter
    USD = enuGlobalCurrencyBase
    XXXUSD = enuGlobalCurrencyCounter
End Enum
