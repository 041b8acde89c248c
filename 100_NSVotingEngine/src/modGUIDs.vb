''' <summary>
''' Holds GUID strings as compile-time constants for the assembly and for the library's classes,
''' interfaces, events and controls. Most types get a matched class and interface pair, and some
''' also get an event identifier. A new type therefore needs its own fresh set here, because reusing
''' a value gives two types the same identifier. Nothing in this module checks or parses the
''' strings.
''' </summary>
Friend Module modGUIDs
    ''' <summary>
    ''' Identifies the assembly as a whole, separate from the per-type values below.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "04848F4E-5787-49E3-97C7-6F3A1A29923E"
    

    ''' <summary>
    ''' Each group follows the name pattern of type name plus ClassId, InterfaceId and, for some
    ''' types, EventID. The letter case of the suffix varies between groups.
    ''' </summary>
    Friend Const CSecurityClassId As String = "57AB5BCA-FD46-44BD-A34B-66B447F1D54F"
    Friend Const CSecurityInterfaceId As String = "A5A8D985-E49A-4487-9367-CD30F5A99A63"
    Friend Const CSecurityEventID As String = "AD1ED52E-82A2-4218-A359-E46DB1107F3F"
    Friend Const CDPClassId As String = "25AFE5BD-9504-4891-B6C3-06A740AD2BD4"
    Friend Const CDPInterfaceId As String = "66177A74-D7A2-4F8F-8CD4-0B183DA3199D"
    Friend Const CVotingEngineLibClassId As String = "95BE9224-F3AB-4AF9-AA14-8EC53FCB8C03"
    Friend Const CVotingEngineLibInterfaceId As String = "75F39BB7-E5F0-40D9-8DF0-1302ADB75879"

    Friend Const CProfileImportClassID As String = "234C38D1-7F99-4776-BE06-1314072BEA86"
    Friend Const CProfileImportInterfaceID As String = "2E865A1C-CE08-4B32-BF4A-7273196A861C"
    Friend Const CStrategyManagerClassId As String = "AA502EED-B4B1-4C2C-B78C-016B88E6FA47"
    Friend Const CStrategyManagerInterfaceId As String = "10D5E67E-6D81-466E-8980-10E935A9FDD3"
    Friend Const CStopInfoClassId As String = "8978F831-214A-4E4A-85DD-2166E3CDDDEE"
    Friend Const CStopInfoInterfaceId As String = "ABB60BDD-FC8B-47B6-88B2-45AB93A87396"
   
    Friend Const CTestingClassId As String = "4C63C042-199C-4778-9265-A905E03D4146"
    Friend Const CTestingInterfaceId As String = "CC04C70D-4D80-4438-90E1-03AB97BC8EEA"

    ''' <summary>
    ''' These three are written with surrounding braces, unlike the bare form of every other
    ''' constant here, so any code that reads them must accept that form.
    ''' </summary>
    Friend Const gsICyleZaGUID As String = "{3C3D5E2A-6A96-4AD9-BCF7-763805DDCFC5}"
    Friend Const gsOTBaseGUID As String = "{D77EB63E-3143-4018-9042-76A3301813CF}"
    Friend Const gsINSPlottableGUID As String = "{C759F103-978A-4A89-8FAA-8D602F296892}"
    ''' <summary>
    ''' Control identifiers follow the same class, interface and event triple.
    ''' </summary>
    Friend Const ctlDSSSettingsClassID As String = "662C8D3B-87CA-4DF7-BAB6-E005CA5C1199"
    Friend Const ctlDSSSettingsInterfaceID As String = "742D225A-C35C-4581-94AE-663384A074F2"
    Friend Const ctlDSSSettingsEventID As String = "11CB132A-7200-4E0E-9237-95EA9ABDB555"

    Friend Const ctlSimulationDSSSettingsClassID As String = "263F0571-AF62-4D09-A14B-FF6AD1BE7068"
    Friend Const ctlSimulationDSSSettingsInterfaceID As String = "AF90729F-B636-4137-B6D6-F9D4797B5CAE"
    Friend Const ctlSimulationDSSSettingsEventID As String = "35E26FBB-5B09-49D1-9191-5BE81511C44B"
    Friend Const CTradeScopeMgrClassId As String = "672089C6-0191-48BB-8EC4-04712F0FE71C"
    Friend Const CTradeScopeMgrInterfaceId As String = "308CA566-ED15-4D2B-952F-6C594E9820E8"


    Friend Const frmStrategyPromptOTXPressClassID As String = "CAA88B06-A4C4-47C1-A4BD-7CB56105BA41"
    Friend Const frmStrategyPromptOTXPressInterfaceID As String = "F57F8B7B-A63E-469A-9461-1CAE26EA5AD6"
    Friend Const frmStrategyPromptOTXPressEventID As String = "1670DF96-4BC6-4364-9EF3-88E650C296AB"

#Region "Added for 1.0.3.0"
    'Base Class Guid's
    Friend Const CEquityClassId As String = "5DC454AB-097B-438C-ACA3-DB24016607B7"
    Friend Const CEquityInterfaceId As String = "8B2EB5B4-8648-4BC4-8CAB-0D8506147052"
    Friend Const CITSManagerClassId As String = "CBD329D2-D429-4BC1-BF08-7A26C8852474"
    Friend Const CITSManagerInterfaceId As String = "A86BA09B-F729-485E-98C4-4F8F5675A091"


#End Region

End Module
