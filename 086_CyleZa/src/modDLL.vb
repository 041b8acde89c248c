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

    ''' <summary>
    ''' A missing library file raises DllNotFoundException at the first call.
    ''' </summary>
    Public Declare Function ConvertBlobToArray Lib "Dlls\OTUtil2020.dll" (ByRef vatBlob As Object, ByRef adDate As Object, ByRef afOpen As Object, ByRef afHigh As Object, ByRef afLow As Object, ByRef afClose As Object, ByRef afVolume As Object, ByRef afOpenInt As Object) As Integer
    ''' <summary>
    ''' Each Object passed ByRef marshals as a VARIANT.
    ''' </summary>
    Public Declare Function ConvertArrayToBlob Lib "Dlls\OTUtil2020.dll" (ByRef vatBlob As Object, ByVal lNumRec As Integer, ByRef adDate As Object, ByRef afOpen As Object, ByRef afHigh As Object, ByRef afLow As Object, ByRef afClose As Object, ByRef afVolume As Object, ByRef afOpenInt As Object) As Integer
End Module
