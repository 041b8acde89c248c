''' <summary>
''' Holds fixed GUID strings as Friend constants, with one identifier for the assembly and
''' class/interface pairs for the active pattern, enterprise library, pattern manager, tool, info,
''' security and testing areas.
''' </summary>
Module modGUIDs

	'------------------------------------------------------------------------------------------------------------------------
	' Patterns Engine Assembly GUID
	'------------------------------------------------------------------------------------------------------------------------
	Friend Const ASSEMBLY_GUID As String = "75CD97BD-585B-4EE5-A3CA-7EBB56395CFE"


	'------------------------------------------------------------------------------------------------------------------------
	' active pattern
	Friend Const CActivePatternClassID As String = "1AF3C84F-5E8E-445A-993F-9D2E2B9B0C34"
	''' <summary>
	''' Each area has a separate class GUID and interface GUID, and no two constants in this module
	''' share a value.
	''' </summary>
	Friend Const CActivePatternInterfaceID As String = "CC8793A8-6D05-472C-BE3B-35C449764A5C"

	'------------------------------------------------------------------------------------------------------------------------
	' Enterprise
	Friend Const CPatternEngineLibClassId As String = "453EB748-5131-4530-9139-C49713196C4B"
	Friend Const CPatternEngineLibInterfaceId As String = "6047B263-DCBB-470D-A5D7-414C0D66879F"

	' Pattern Mgr
	Friend Const CPatternManagerClassId As String = "E6210DDB-D655-4FA5-A61B-B2BBD32552B4"
	''' <summary>
	''' The GUIDs are plain strings without braces, so any code that needs braces or a Guid value
	''' has to add or parse them itself.
	''' </summary>
	Friend Const CPatternManagerInterfaceId As String = "A8C7673E-15D9-46A4-8B74-2461CA8A6FD4"

	' Pattern Tool
	Friend Const CPatternToolClassId As String = "735744F1-8F15-4990-9471-059E514E13E7"
	Friend Const CPatternToolInterfaceId As String = "F201D59B-ECA1-4C75-AD42-6CD2E8F017B7"

	' Pattern Info
	Friend Const CPatternInfoClassId As String = "7C43B573-5A6F-4AE7-BA20-B73C55E68AF2"
	Friend Const CPatternInfoInterfaceId As String = "D0D498D8-1810-4C50-9345-D9075F2055D2"

	'------------------------------------------------------------------------------------------------------------------------
	' security
	Friend Const CSecurityClassID As String = "794E7AD4-1E1F-41CE-88C4-99DCB5D4F1E9"
	Friend Const CSecurityInterfaceId As String = "5BF48663-8D8B-454F-9657-D8D28162C17F"
	''' <summary>
	''' Security is the only area with a third identifier, a separate event GUID next to its class
	''' and interface GUIDs.
	''' </summary>
	Friend Const CSecurityEventID As String = "ADD40FF7-593F-4765-A3A2-A122F6147DC8"

	'------------------------------------------------------------------------------------------------------------------------
	' testing
	Friend Const CTestingClassId As String = "C47FAE16-6DE8-4B0D-ACFC-1FF3551021A0"
	''' <summary>
	''' Being Friend, these constants are visible only within this assembly.
	''' </summary>
	Friend Const CTestingInterfaceID As String = "F91EC792-333D-44DF-A138-470AC5EB4609"

End Module
