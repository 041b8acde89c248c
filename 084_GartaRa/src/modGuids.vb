''' <summary>
''' Groups the fixed GUID strings for the assembly in one module. Each class listed gets a pair of
''' constants, a class id and an interface id, written in the hyphenated 8-4-4-4-12 hex form without
''' braces. CSecurity also has a third, event id. All are Friend constants, so they are visible only
''' inside this assembly and compile into place where used. The values act as identities, so each
''' must stay unique and unchanged once anything outside depends on them.
''' </summary>
Module modGUIDs

    ''' <summary>
    ''' Identity for the assembly as a whole. It stands apart from the class and interface pairs
    ''' below.
    ''' </summary>
    Friend Const ASSEMBLY_GUID                          As String = "9EFC79F6-8AEA-4FD9-9E5D-E1AB26B154E9"

    ''' <summary>
    ''' Each class id sits next to its interface id, and the pairs are named Class/Interface after
    ''' the same class. Adding a class means adding both constants with fresh, unique values.
    ''' </summary>
    Friend Const CNSIndicatorMainClassId                 As String = "FA0FAE53-42D2-421A-A87F-3BCD5D3B2A98"
    Friend Const CNSIndicatorMainInterfaceId             As String = "554574FB-0FF2-4387-8F93-0A488A327067"

    Friend Const CIndicatorLibClassId                   As String = "7B3F7EE1-7B7F-4EBA-BF23-635C34A7CBB1"
    Friend Const CIndicatorLibInterfaceId               As String = "37F3156B-9845-4B80-BAF6-880DF0ED3299"

    Friend Const CCalc_DPCOTDataClassId                 As String = "D05DDEA5-CE86-4DAC-A662-3B1BD9105FFA"
    Friend Const CCalc_DPCOTDataInterfaceId             As String = "A38BA007-8657-4EBE-9DB8-8D4CEF69415B"

    Friend Const CCalc_DPMedianClassId                  As String = "48F17D7C-017A-4FAB-87B3-27717C45B443"
    Friend Const CCalc_DPMedianInterfaceId              As String = "82EE624B-D150-4088-B60D-DF4FA863D414"

    Friend Const CCalc_DPSWLevelsClassId                As String = "165D1570-491C-443D-9215-22A14CA299CE"
    Friend Const CCalc_DPSWLevelsInterfaceId            As String = "36071CBC-74E9-4E2D-B025-6B29ADF0F6DA"

    Friend Const CCalc_DPTrendLinesClassId              As String = "B4D3E451-EB2E-4D33-A3AC-67C6FD00823B"
    Friend Const CCalc_DPTrendLinesInterfaceId          As String = "42C67992-5C15-4A27-A009-22E53D4C0563"

    Friend Const CCalc_DPVolatilityClassId              As String = "30684588-F223-496D-AC96-BA966B8E4D2B"
    Friend Const CCalc_DPVolatilityInterfaceId          As String = "797CB8BB-69E8-435C-A7EA-6417945F9A0B"

    Friend Const CCalc_DPZigZagsClassId                 As String = "FA75E8AE-E8A1-4D5A-8678-E8576F4E8B98"
    Friend Const CCalc_DPZigZagsInterfaceId             As String = "D77BDC37-75E4-4E0D-8D07-CFB6F5311965"

    Friend Const CCalc_SeasonalityModuleClassId         As String = "FCF0A60D-19E0-40B1-B1FE-87029246501F"
    Friend Const CCalc_SeasonalityModuleInterfaceId     As String = "424C2472-E139-408E-8CFD-7405569C0721"

    Friend Const CCalc_SimpleMovAvgClassId         As String = "B3CEBCF3-614F-4C7E-B2E8-E8FC8F9F7920"
    Friend Const CCalc_SimpleMovAvgInterfaceId     As String = "35C1885D-ED9B-4370-935A-263A643F03EC"

    Friend Const CCalc_PointAndFigureClassId            As String = "F11ADEEE-F04D-49AC-BF19-6F50C2FB5E46"
    Friend Const CCalc_PointAndFigureInterfaceId        As String = "161ED709-B905-437B-AAA4-D6626F65B235"

    Friend Const CCalc_EquityCurveClassId               As String = "E6DC1559-BE13-43CA-8CEE-93B788C40730"
    Friend Const CCalc_EquityCurveInterfaceId           As String = "19721D4D-4094-4796-AF3C-459CBE7C58D2"

    Friend Const CCalc_OptionPLCurvesClassId            As String = "8C5BFBFD-B1F5-4E68-98D1-B8A4B4644DB1"
    Friend Const CCalc_OptionPLCurvesInterfaceId        As String = "F0E69E1B-F7FC-4260-A26E-B8A2E94DB3DF"

    Friend Const CCalc_WildersPivotsClassId             As String = "6D0FD602-972C-477D-82A7-C3EA0DE27EDC"
    Friend Const CCalc_WildersPivotsInterfaceId         As String = "3E4F2084-EBD3-45D8-BAAC-664701FE5C8F"

    Friend Const CCalc_DynamicTargetClassId             As String = "B877BE9C-EE9A-4354-9E9E-6CCAC24FDBB6"
    Friend Const CCalc_DynamicTargetInterfaceId         As String = "151430BD-04D9-4C02-AAE0-67A4B9BBB86E"

    Friend Const CSecurityClassId                       As String = "4BC133CA-BDFE-4D64-85D2-041020BA2F29"
    Friend Const CSecurityInterfaceId                   As String = "158B04D7-5CDA-4D4E-AD6A-00E4E36FC8DF"
    ''' <summary>
    ''' Only CSecurity carries an event id besides its class and interface ids. Another class that
    ''' raises events would need a constant like this one as well.
    ''' </summary>
    Friend Const CSecurityEventID                       As String = "B6D080B2-B3C8-4825-8A00-E1049BFCC6B9"

End Module
