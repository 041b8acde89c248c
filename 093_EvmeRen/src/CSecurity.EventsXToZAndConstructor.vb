' Declares one authorization event per feature, and a constructor that makes the new instance the
' shared security object, seeds the random generator, and stores the path of NS.lfi under common
' application data.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO

Partial Public Class CSecurity

    Private msPath As String
    Public Event AuthorizeXPS As AuthorizeXPSEventHandler
    Public Event AuthorizeXLS19 As AuthorizeXLS19EventHandler
    Public Event AuthorizeConnorsRSI As AuthorizeConnorsRSIEventHandler
    Public Event AuthorizeMarketVision As AuthorizeMarketVisionEventHandler
    Public Event AuthorizeAllIndicators As AuthorizeAllIndicatorsEventHandler
    Public Event AuthorizeStrategyWizard5 As AuthorizeStrategyWizard5EventHandler

    Public Sub New()
        MyBase.New()
        Dim oUtil As PelviLix.CUtility
        oUtil = New PelviLix.CUtility

        ' Each new instance overwrites the global reference, so the last one constructed wins.
        modMain.goSecurity = Me

        ' Seeds Rnd from the system timer.
        Call Randomize()

        ' Build path to 'NS.lfi' file.
        msPath = oUtil.GetDirectoryCommonApplicationData & "\NS.lfi"
    End Sub

End Class
