' Ties the pattern manager to this class's lifecycle: Initialize builds and publishes it before
' base setup, and Deinitialize disposes and clears it before base teardown.
Imports CallaRo
Imports PelviLix
Imports System.Data.OleDb

Partial Public Class CPersonality

    Public Overrides Sub Initialize()
        Dim oPatternMgr As New CPatternManager

        Call oPatternMgr.Initialize()
        modMain.goPatternMgr = oPatternMgr
        MyBase.Initialize()
    End Sub
    Public Overrides Sub Deinitialize()
        If goPatternMgr IsNot Nothing Then
            Call goPatternMgr.Dispose()
            goPatternMgr = Nothing
        End If
        MyBase.Deinitialize()
    End Sub

End Class
