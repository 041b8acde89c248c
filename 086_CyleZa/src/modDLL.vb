Module modDLL
    '************************************************************************************
    'Win32 DLL prototypes
    '************************************************************************************

    Friend Const VOTING_ENG_NAMESPACE As String = "OTVotingEngine"

    ' Declares for Byte Array to MS Binary Format API
    Public Declare Function ConvertMSBin2Float Lib "Dlls\OTMain2020.dll" Alias "CVSByteArray" (ByRef nData As Byte) As Single
    ''' <summary>
    ''' abData takes the first element of a byte array, which needs at least four bytes to hold an
    ''' MS Binary Format single.
    ''' </summary>
    Public Declare Sub ConvertFloat2MSBin Lib "Dlls\OTMain2020.dll" Alias "MKSByteArray" (ByVal fX As Single, ByRef abData As Byte)

    ' ConvertBlobToArray and ConvertArrayToBlob of Dlls\OTUtil2020.dll take VARIANTs (ByRef Object),
    ' which Mono does not marshal to native code: they are the stand-in stubs/OTUtil2020, imported
    ' by the project.
End Module
