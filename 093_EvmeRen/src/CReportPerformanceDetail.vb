Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Typed wrapper over the embedded report file CReportPerformanceDetail.rpt, as the part's other report classes
''' are. The class was in no folder of the part and is written for this project from its callers.
''' </summary>
Public Class CReportPerformanceDetail
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "CReportPerformanceDetail.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "OTReportingEngine2020.CReportPerformanceDetail.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

End Class
