Option Explicit On

''' <summary>
''' Enumerated error flags used by the IDE.
''' </summary>
''' <remarks>
''' Do not change the order of this public enumeration,
''' add errors at the end of the enumeration
''' only.
''' </remarks>
Public Enum enumErrorFlag As Integer

    ''' <summary>The plotting line name has a duplicate</summary>
    DuplicatdLineName = 0

    ''' <summary>The line name is missing and needs to be added.</summary>
    MissingLineName = 1

    ''' <summary>Invalid In statement was used in the stop code.</summary>
    InvalidInStop = 2
End Enum
