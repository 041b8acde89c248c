' Three voting rules numbered 1 to 3, each with a short alias; 0 is undefined.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3941AB4B-74FE-4BF3-9E63-AACEBCAEE2BD")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
    All = enuAll
    Majority = enuMajority
    Percent = enuPercentage
End Enum
