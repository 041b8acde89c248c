' Binds an embedded Crystal Reports layout for brokerage accounts to a strongly typed report class
' and wraps that class in a cacheable component. CReportBrokerageAccounts derives from ReportClass
' and names the embedded .rpt resource. It reaches five sections and two parameter fields of that
' layout by position. CachedCReportBrokerageAccounts is the object a report cache works with: its
' getters return a fixed caching policy and its CreateReport builds a new report on request. Every
' setter in both classes is empty, so assigning these properties has no effect.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing


''' <summary>
''' Summary description for CReportBrokerageAccounts.
''' </summary>
Public Class CReportBrokerageAccounts
    Inherits ReportClass

	Public Sub New() 
		MyBase.New
	End Sub

	''' <summary>
	''' Gives the short file name of the embedded layout; the empty setter ignores any value
	''' assigned to it.
	''' </summary>
	Public Overrides Property ResourceName() As String 
		Get
			Return "CReportBrokerageAccounts.rpt"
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


    ''' <summary>
    ''' The base class uses this name to find the layout among the assembly's embedded resources. It
    ''' must match the namespace-qualified resource name exactly, so renaming the .rpt file or the
    ''' root namespace breaks loading.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "OTReportingEngine2020.CReportBrokerageAccounts.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Each Section accessor indexes ReportDefinition.Sections by position: Section1 reads
    ''' Sections(0) and Section5 reads Sections(4). A layout with fewer than five sections makes the
    ''' higher accessors fail on an out-of-range index. Browsable(False) and the Hidden visibility
    ''' keep these accessors out of the property grid and out of designer-serialized code.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Shadows ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(0)
        End Get
    End Property


    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
Public Shadows ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(1)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(2)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(3)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return MyBase.ReportDefinition.Sections(4)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            ' Parameter accessors rely on the order of parameters inside the .rpt: REPORT_TITLE is
            ' field 0 and Broker is field 1. If the parameters are reordered in the layout, these
            ' accessors return each other's field without any error.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_Broker() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(1)
        End Get
    End Property

End Class

<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportBrokerageAccounts
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Each getter in this class returns a constant, so callers can read the caching policy but
    ''' cannot change it per instance.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean _
     Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean _
        Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan _
        Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument _
            Implements ICachedReport.CreateReport
        Dim rpt As CReportBrokerageAccounts = New CReportBrokerageAccounts
        ' A new report is built on every call. It takes this component's Site so that it sits in
        ' the same container as the component that created it.
        rpt.Site = Me.Site
        Return rpt
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String _
        Implements ICachedReport.GetCustomizedCacheKey
        ' The default for most reports is to return a null.  The CacheKey will be auto-generated.
        ' If you must look at RequestContext for your own custom implementation, return the key here.
        Dim key As String = Nothing
        Return key
    End Function

End Class
