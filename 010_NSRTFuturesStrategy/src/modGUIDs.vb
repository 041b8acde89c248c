' Holds the fixed GUID string that identifies this assembly.
Option Explicit On

Friend Module modGUIDs

#Region " ASSEMBLY-GUID - classes "

    Friend Const ASSEMBLY_GUID As String = "DC993E46-5140-44C2-AFD6-F340CB90C68E"

#End Region

End Module
