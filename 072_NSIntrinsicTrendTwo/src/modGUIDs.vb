''' <summary>
''' Holds the one GUID string this assembly uses.
''' </summary>
Friend Module modGUIDs

    '-------------------------------------------------------------------------------
    ' Assembly GUID:  If you need a new GUID, increment or change in any way the
    '   GUID below.  Use this updated GUID anytime you need a GUID for this assembly
    '
    Friend Const ASSEMBLY_GUID As String = "82310A1C-AA5D-4B1B-A1F6-B92A9DA85726"

End Module
