' Defines a fixed set of GUID strings that other code in the same assembly reads as compile-time
' constants, grouped under one header per name. There is no logic, shared mutable state or
' required call order here. Each value uses the 8-4-4-4-12 hexadecimal layout without braces,
' which the .NET Guid parser and Guid-taking attributes accept as written. Most groups pair a
' ClassId with an InterfaceId, and many add a third event identifier.
Option Explicit On
#Region "IDL Definitions"

''' <summary>
''' As a Module, its members are shared and can be used anywhere in the assembly without qualifying
''' them by the module name, while Friend keeps them out of reach of other assemblies.
''' </summary>
Module modGUIDs
    '========================== ntsdata.idl ==============================================================

    '---- Assembly ----
    Friend Const ASSEMBLY_GUID As String = "4DAA7355-AC01-467D-A734-FDB58AAA8D2B"


    '---- CNSDataLib ----
    Friend Const CNSDataLibClassId As String = "1DDA2FA1-24DD-4C17-874A-919FDB1668B9"
    ''' <summary>
    ''' Const strings are substituted into each use at compile time, so editing a value here takes
    ''' effect only once the code that references it is rebuilt.
    ''' </summary>
    Friend Const CNSDataLibInterfaceId As String = "71ED9D77-7581-44E5-A4C4-FEABEA7633FF"

    '---- CLSNSData ----
    Friend Const CLSNSDataClassId As String = "6DCA0BDF-0F49-4774-987E-0BCEA8092EEC"
    ''' <summary>
    ''' A new group needs freshly generated values; copying one from a neighbouring group would give
    ''' two names the same identity.
    ''' </summary>
    Friend Const CLSNSDataInterfaceId As String = "47CF65BB-B06C-464F-9E4E-E32E77C8E254"

    '---- CBatchDownload ----
    Friend Const CBatchDownloadClassID As String = "B5BA7743-1F0D-40D0-827C-60EE3E49EECF"
    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so the ID suffix here and the Id suffix used
    ''' elsewhere resolve alike whatever casing a caller types.
    ''' </summary>
    Friend Const CBatchDownloadInterfaceID As String = "6DD04F68-7D3C-496D-B342-23540AF27758"
    ''' <summary>
    ''' Event identifiers are named with either EventID or EventsId depending on the group; the
    ''' extra s is part of the name, so a reference must match the spelling of that particular
    ''' group.
    ''' </summary>
    Friend Const CBatchDownloadEventID As String = "F40BA1D6-9D37-40B0-8D11-F0216EAAA268"

    '---- CIni ----
    Friend Const CIniClassId As String = "3C48D3ED-BB71-457E-92EC-A96D425397B5"
    ''' <summary>
    ''' This group defines only class and interface values with no event identifier, so a reference
    ''' to an event constant under this name would fail to compile.
    ''' </summary>
    Friend Const CIniInterfaceId As String = "F58FD445-6D45-4BDF-A911-C0F53FE2AB5E"

    '---- CEODNSData ----
    Friend Const CEODNSDataClassId As String = "31A0B63B-8125-4D7F-A306-0A562CE103F5"
    Friend Const CEODNSDataInterfaceId As String = "5EB8E7D4-5B47-482F-90EF-31CF6BA04F31"
    ''' <summary>
    ''' This group uses the plural EventsId spelling, as the last two groups do, unlike the EventID
    ''' groups between them.
    ''' </summary>
    Friend Const CEODNSDataEventsId As String = "85963385-AF1B-42BC-8285-5AEBA90E0B53"

    '=================== ctlOmniScans ==============================
    Friend Const ctlOmniScansClassId As String = "AF9E0AAD-7945-48AE-9DB0-306505655EC3"
    ''' <summary>
    ''' The values are plain strings, not Guid instances; code needing a Guid must parse them, and
    ''' parsing throws on malformed text, so an edited value must keep exactly 32 hex digits grouped
    ''' 8-4-4-4-12.
    ''' </summary>
    Friend Const ctlOmniScansInterfaceId As String = "2753F70E-D064-42F1-A463-8367E570E820"
    Friend Const ctlOmniScansEventID As String = "0C111B72-D951-4AC7-9D6C-B305BD6393B4"

    '=================== ctlOmniScansV2 ==============================
    Friend Const ctlOmniScansV2ClassId As String = "EC4CC75B-3FE3-447F-88EC-48978DECBDF5"
    ''' <summary>
    ''' The V2 names hold values of their own rather than reusing the preceding group's, so the two
    ''' sets are identified separately.
    ''' </summary>
    Friend Const ctlOmniScansV2InterfaceId As String = "C2E89D46-0605-46C0-8FD7-439946A483E4"
    Friend Const ctlOmniScansV2EventID As String = "EF580618-DDAE-4EB1-AE79-3D5DB2586888"

    '=================== frmOmniScan ==============================
    Friend Const frmOmniScanClassID As String = "83D48250-517E-4A87-BBFE-4BAA2A140122"
    ''' <summary>
    ''' As with the ini group, only class and interface values exist under this name.
    ''' </summary>
    Friend Const frmOmniScanInterfaceId As String = "FD6D0AB9-48DF-42E6-92DC-86541B453C61"

    '=================== COmniScans ==============================
    Friend Const COmniScansClassId As String = "6CC841BE-0487-4C6E-ABD0-33285165BB0A"
    Friend Const COmniScansInterfaceId As String = "4CF50886-B7D9-427B-B476-0F4FC1B701AD"
    Friend Const COmniScansEventID As String = "50EC926B-586F-49F4-8D8C-3EB938C27977"

    '=================== COS_SymbolListMgr ==============================
    Friend Const COS_SymbolListMgrClassId As String = "944CE979-EFCF-47D4-BAAA-A3DA12FB9634"
    Friend Const COS_SymbolListMgrInterfaceId As String = "6897E71F-F7D7-4478-93A3-65C0D54C5E9B"
    ''' <summary>
    ''' From here the symbol-list, folder, collection and criteria-rule groups all follow the same
    ''' three-constant layout of class, interface and EventID.
    ''' </summary>
    Friend Const COS_SymbolListMgrEventID As String = "DB0FAA86-CB56-44DD-A5C5-277DB38FBF40"

    '=================== COS_SymbolList ==============================
    Friend Const COS_SymbolListClassId As String = "3DC47B01-4179-4F11-A007-FF0AC6A08AE6"
    Friend Const COS_SymbolListInterfaceId As String = "E9DC53E4-92E5-41C5-ABC9-5BE97779A710"
    Friend Const COS_SymbolListEventID As String = "713482D1-E864-450A-91E1-7E6FD05E5A2D"

    '=================== COS_SymbolListFolder ==============================
    Friend Const COS_SymbolListFolderClassId As String = "160D7864-125B-442F-BE7F-7D4B65F49554"
    Friend Const COS_SymbolListFolderInterfaceId As String = "A3EDB995-43FC-4886-B951-E139AE7D197C"
    Friend Const COS_SymbolListFolderEventID As String = "A22759C1-F1C2-40F2-ACE1-352DB3CD5EDB"

    '=================== COS_SymbolListFolderColl ==============================
    Friend Const COS_SymbolListFolderCollClassId As String = "9DB819FE-D06D-4102-B021-1B98822F24CE"
    Friend Const COS_SymbolListFolderCollInterfaceId As String = "D41181A2-79EE-4F80-B1C5-C88A5465A04E"
    Friend Const COS_SymbolListFolderCollEventID As String = "E0922301-8CA0-4957-AFCB-421B5FF728A1"

    '=================== COS_SymbolListColl ==============================
    Friend Const COS_SymbolListCollClassId As String = "002DB937-D35B-48AA-9CC6-C9EE15EC5C81"
    Friend Const COS_SymbolListCollInterfaceId As String = "97918B17-D3B5-477A-8F42-D63A5B6498EF"
    ''' <summary>
    ''' The Coll groups have their own values, distinct from the single-item group whose name they
    ''' extend.
    ''' </summary>
    Friend Const COS_SymbolListCollEventID As String = "A429F83E-C209-4657-AC8D-A37E11140516"

    '=================== COS_CriteriaRule ==============================
    Friend Const COS_CriteriaRuleClassId As String = "89E85DA4-4FF4-4F3D-B1E2-CC6591EFC16B"
    Friend Const COS_CriteriaRuleInterfaceId As String = "5F1C3587-6AE8-47E1-A9BC-13A9231FF823"
    Friend Const COS_CriteriaRuleEventID As String = "14245CDF-6A66-4E9B-8AB8-D55542E826DD"

    '=================== COS_CriteriaRuleColl ==============================
    Friend Const COS_CriteriaRuleCollClassId As String = "DEA73F9B-FFA3-4A5A-83D5-714D60FC6A9A"
    Friend Const COS_CriteriaRuleCollInterfaceId As String = "807DFD92-8CEF-453A-933C-511F4BD7B736"
    Friend Const COS_CriteriaRuleCollEventID As String = "7271E3BA-994F-4C07-AF19-B143629A9157"

    '--- CCustomGroup ---
    Friend Const CCustomGroupClassId As String = "17DF8065-8353-4978-8062-246D25320FE0"
    Friend Const CCustomGroupInterfaceId As String = "3FC71E94-7A9D-48C2-A134-A2D4366BB1A0"
    Friend Const CCustomGroupEventID As String = "F78BC0A5-2538-4E50-BEEB-0A58EA609FCF"

    '--- CCustomGroupCollection ---
    Friend Const CCustomGroupCollectionClassId As String = "1E5C9F38-4446-451A-88ED-07FDC493C180"
    Friend Const CCustomGroupCollectionInterfaceId As String = "648F5C0F-D06B-47E0-941C-ABA7B9CF2274"
    Friend Const CCustomGroupCollectionEventID As String = "C1D1279A-2975-4816-9D7A-15898FC3F989"

    '--- CCustomGroupManager ---
    Friend Const CCustomGroupManagerClassId As String = "105E9CE2-5949-4AFA-A98E-3ADFC22B6E7A"
    Friend Const CCustomGroupManagerInterfaceId As String = "1742AACE-5FA6-4A7C-997A-BC1534817DEA"
    ''' <summary>
    ''' The header comments switch from the equals-sign banner to the dashed style here; comment
    ''' style has no effect on what is compiled.
    ''' </summary>
    Friend Const CCustomGroupManagerEventID As String = "79D2EF45-2296-4D64-9686-33DDA5D94A00"

    '--- CNSSymbol ---
    Friend Const CNSSymbolClassId As String = "35AF1680-1C8F-4326-9364-5F9E59F23B74"
    Friend Const CNSSymbolInterfaceId As String = "6F9C8687-7CF5-436B-8FAD-24F1A9BC82BD"
    Friend Const CNSSymbolEventID As String = "3F0927BA-31AF-4C30-B2B6-941E230B4DA5"

    '--- CSecurity ---
    Friend Const CSecurityClassId As String = "D39FDB14-5869-4109-AF66-4CF1E86EB209"
    Friend Const CSecurityInterfaceId As String = "ECE81A1B-E9A9-4DE4-AFCB-410A468B729F"
    Friend Const CSecurityEventID As String = "814529E8-DEB5-43DE-8CC3-AC7BC30FB822"

    '--- CSubscription ---
    Friend Const CSubscriptionClassId As String = "E0FC025E-2C7A-4413-BA27-804BC88231C4"
    Friend Const CSubscriptionInterfaceId As String = "9CDA0BD6-493B-43B9-AB1A-DD6DC1FA6F04"
    Friend Const CSubscriptionEventID As String = "351F991D-CCA7-41E6-9C8A-DB3DE70E17EA"

    '--- CSubscriptionCollection ---
    Friend Const CSubscriptionCollectionClassId As String = "6133FF61-1949-4CC6-B98C-3592CDFB4B62"
    Friend Const CSubscriptionCollectionInterfaceId As String = "4B112084-32A3-4885-A9FC-C6E67335CB3D"
    Friend Const CSubscriptionCollectionEventID As String = "E468C4CD-7879-4803-9B11-F8233E73732B"

    '--- CMarketScansManager ---
    Friend Const CMarketScansManagerClassId As String = "5F37C517-3177-4237-8AC5-676357C74540"
    Friend Const CMarketScansManagerInterfaceID As String = "6B8938E4-ED95-4AB1-BE43-47846035DC5A"
    ''' <summary>
    ''' In this group the interface constant ends in ID and the event constant in EventsId, so both
    ''' suffixes must be spelled this way when referenced.
    ''' </summary>
    Friend Const CMarketScansManagerEventsID As String = "1BFD5E81-7509-4B6F-8651-5F05F8EC5394"

    '--- COmniVestAccountsManager ---
    Friend Const COmniVestAccountsManagerClassId As String = "CDF55886-3458-45AF-841D-BB1853B65C9E"
    Friend Const COmniVestAccountsManagerInterfaceID As String = "E39134D2-9E26-4CA7-A109-E70814F434F7"
    ''' <summary>
    ''' The #End Region after the module closes the region opened above it; regions only fold the
    ''' editor view and do not change compilation.
    ''' </summary>
    Friend Const COmniVestAccountsManagerEventsID As String = "C6529BE4-6709-4D73-867E-335BDDABC32B"

End Module
#End Region
