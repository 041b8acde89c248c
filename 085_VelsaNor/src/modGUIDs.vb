' Holds fixed GUID strings for the assembly and for the class and interface identities of two
' indicator types, as Friend constants visible only inside this assembly.
Option Strict On

Friend Module modGUIDs

#Region " Assembly "

    Friend Const ASSEMBLY_GUID As String = "2C878D0A-64C9-46DA-8C6A-15E9ABE3B6A4"

#End Region

#Region " Interfaces "

#Region " CMTIIndicatorOne "

    Friend Const CMTIIndicatorOneClassId As String = "725ADA67-2094-44BD-A15C-6129A24277A6"
    ' Internal reference to CMTIIndicatorOne
    Friend Const CMTIIndicatorOneInterfaceId As String = "F1286F69-112B-4533-A164-D358E57328C9"

#End Region

#Region " CMTIIndicatorTwo "

    ' Internal reference to CMTIIndicatorTwo
    Friend Const CMTIIndicatorTwoClassId As String = "2F17A677-BA11-46D4-A7D8-F72E69FD0E47"
    Friend Const CMTIIndicatorTwonterfaceId As String = "FEC8D83E-16F9-47AD-8FCA-F02B2DD2E0BE"

#End Region

#End Region

End Module
