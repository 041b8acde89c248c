''' <summary>
''' Collects the fixed GUID strings as Friend constants: one for the assembly, then a class ID and
''' an interface ID for each named class, listed in that pair order.
''' </summary>
Public Module modGuids

    ''' <summary>
    ''' Written without braces, in the plain hyphenated form that every GUID string in this module
    ''' shares.
    ''' </summary>
    Friend Const ASSEMBLY_GUID = "21FB2172-C0B0-41FA-A4FE-39743342D8BC"
    '--- CoClass GUIDs
    Friend Const CLoadSaveLibClassId = "BB5E7C0A-6078-4DA6-92B6-C03EEE6E38BC"
    Friend Const CLoadSaveLibInterfaceId = "022FC51E-3F44-4A47-BE06-F7F525301F3E"
    ''' <summary>
    ''' Every value here is distinct; giving two constants the same string would make their classes
    ''' indistinguishable by ID.
    ''' </summary>
    Friend Const CLSAIQClassId = "C34F8BEB-3DD0-4D6C-8537-17CC56461FAE"
    Friend Const CLSAIQInterfaceId = "A7DB1889-1736-497B-9427-F129DAE169F9"
    Friend Const CLSMetaStockClassId = "E1E124D8-F35E-472F-B2FE-A53A4158AF70"
    Friend Const CLSMetaStockInterfaceId = "EF32F396-2DAB-46B4-A91C-4AF9BB41E9E0"
    Friend Const CLSDalrizaClassId = "E25BA84D-8D4B-4868-985E-7B5F6C503F20"
    Friend Const CLSDalrizaInterfaceId = "C0B9AAD9-FE0B-4EAB-BFD1-D72AC97B650E"
    Friend Const CLSTC2000ClassId = "D193E2E7-D707-4BFF-A3E3-3918D04F3E73"
    Friend Const CLSTC2000InterfaceId = "B77B9B6B-B7F9-42A2-864F-02AAC57961A8"
    Friend Const CLSCSVClassID = "4C1EE358-FF7D-4AA8-807E-8CD9043E580D"
    Friend Const CLSCSVInterfaceID = "740F34BC-1BA6-44BB-8E09-FA5B2413DF1F"
    Friend Const CTestingClassId = "A12F13B6-ECE7-4D19-8428-3F40AF54854D"
    Friend Const CTestingInterfaceId = "BE88243B-FE9E-47F7-ADB4-88A5958319D9"
    Friend Const CLSCSIClassId = "3145A6C4-81B5-43FA-8C77-870E25B1ABC0"
    Friend Const CLSCSIInterfaceId = "1BF45D96-907C-4FF4-A3DD-8489F7BB7170"

End Module
