''' <summary>
''' GUID constants; the second matches the component's ComClass attribute.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "98D4F26A-8ACE-4C8E-ABEF-2534322701C4"
  Friend Const CDATAENGINE_GUID As String = "74F60C27-172E-4C85-B7AA-6FC1469BE47C"
End Module
