' A single check: whether a customer number is authorized.
Imports System
Imports System.Runtime.InteropServices

<Guid("D7ED2C38-A7E4-4AA0-9013-85D99C1C9A73")> Public Interface ISDKAuthorize
    Function Authorized(ByVal nCustNum As Integer) As Boolean
End Interface
