''' <summary>
''' Holds the assembly GUID and, for each pattern class, a pair of GUID strings (one ClassId, one
''' InterfaceId) as Friend constants, so they are visible only inside this assembly.
''' </summary>
Friend Module modGUIDs

    'ASSEMBLY GUID: every serious dll should have its own GUID
    Friend Const ASSEMBLY_GUID As String = "509E4E4A-ACDD-4ADB-8282-421A15839106"

#Region "Class GUIDs"

    ''' <summary>
    ''' Every pair follows one naming rule, C&lt;name&gt;ClassId beside C&lt;name&gt;InterfaceId,
    ''' and all values shown are distinct; adding a class means adding both constants with fresh
    ''' GUIDs.
    ''' </summary>
    Friend Const CPatternsLibClassId As String = "E625378B-88E7-4068-B0CA-3EFC11B11C8C"
    Friend Const CPatternsLibInterfaceId As String = "ADC6B662-08D7-444D-A06E-889D3484A067"

    Friend Const CPatternFibonacci3ClassId As String = "0EB53067-FF88-484C-B4FC-E1F57BA74976"
    Friend Const CPatternFibonacci3InterfaceId As String = "552E4524-DF36-4521-AEED-FF9488733FC1"

    Friend Const CPatternGap3ClassId As String = "DB4D4FEB-938E-4ABF-BA82-A765A09CB763"
    Friend Const CPatternGap3InterfaceId As String = "129289B1-0BC8-4D25-A358-156D4DCC39DB"

    Friend Const CPatternSaucer3ClassId As String = "DDBA7C2C-A90E-4C2C-AD70-077297695E71"
    Friend Const CPatternSaucer3InterfaceId As String = "4CE45CFB-AB6A-4B6B-AA34-04F21DFC2B97"

    ''' <summary>
    ''' Being Const, each value is compiled as a literal into every place that reads it.
    ''' </summary>
    Friend Const CPatternVolume3ClassId As String = "75D8FF2E-1E04-4BE0-B435-2E641F8DA029"
    Friend Const CPatternVolume3InterfaceId As String = "7656E67B-62F7-42A9-9DA7-661559A1625C"

    Friend Const CPatternTrendlines3ClassId As String = "18696C20-EA7B-4FE1-9ECA-6D60324F09D6"
    Friend Const CPatternTrendlines3InterfaceId As String = "9A40F751-5DBF-4353-BB9E-DB276CA00097"

    Friend Const CPatternConsolidations3ClassId As String = "51DBE4B7-1116-4249-AC29-22CB5922630A"
    Friend Const CPatternConsolidations3InterfaceId As String = "069D0BDB-0796-48DE-B35E-8DFF61EFB92D"

    ''' <summary>
    ''' Keep the ClassId and InterfaceId of a pair different from each other.
    ''' </summary>
    Friend Const CPatternSupportResistance3ClassId As String = "734F94B3-D63F-4D63-829A-2A1897A09AB3"
    Friend Const CPatternSupportResistance3InterfaceId As String = "4F6EE3A9-2A7F-49A8-9A95-299278AB6E04"

#End Region

End Module
