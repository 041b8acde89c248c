''' <summary>
''' PRODUCTMDB starts with a backslash, so it joins a directory path without a trailing separator.
''' </summary>
Module modMain

    '=== Public Constants =====================================

    ' Path to MDB Database from programs current directory
    Friend Const PRODUCTMDB As String = "\OT.otd"

    '=== Private Constants ====================================

    Friend Const PROJECT_ASSEMBLY_KEY = "C:\Dev\NSSignalsEngine\VB60\Dlls\LoadSave.snk"
End Module
