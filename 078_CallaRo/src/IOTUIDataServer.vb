' Declares user-interface callbacks: retrying a real-time login, showing a message box that
' returns an Integer, logging text and toggling animation.
Imports System.Runtime.InteropServices

<Guid("A5BB0D82-A082-4202-8F23-FB809E52BF2E")> _
Public Interface IOTUIDataServer
    Function RetryRTLogin(ByVal sMessage As String, ByVal sTitle As String, ByVal bModifySettings As Boolean) As Boolean
    Function ShowMsgBox(ByVal sPrompt As String, ByVal nButtons As Integer, ByVal sTitle As String) As Integer
    Sub Log(ByVal sMessage As String)
    Sub EnableAnimation(ByVal bEnabled As Boolean)
End Interface
