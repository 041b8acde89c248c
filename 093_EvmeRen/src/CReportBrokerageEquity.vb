' Exposes the embedded equity Crystal Reports layout as a typed ReportClass together with a
' component that hands instances to a report cache. The report class returns fixed resource names
' and maps five sections and five parameters to named accessors by index. Its parameter order
' differs from the account-style reports: the title comes last here. CachedCReportBrokerageEquity
' returns a constant caching policy and builds a new report on each CreateReport call. All setters
' are empty.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing


''' <summary>
''' Summary description for CReportBrokerageEquity.
''' </summary>
Public Class CReportBrokerageEquity
    Inherits ReportClass

	''' <summary>
	''' Adds nothing beyond the base constructor; which layout is used comes from the resource-name
	''' properties below.
	''' </summary>
	Public Sub New() 
		MyBase.New
	End Sub

	Public Overrides Property ResourceName() As String 
		Get
			Return "CReportBrokerageEquity.rpt"
		End Get
		Set(ByVal value As String)
			' Do nothing
		End Set
	End Property

    ''' <summary>
    ''' Always answers True to the base class; any value assigned is discarded.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' The base class locates the embedded layout by this namespace-qualified name, so it must stay
    ''' in step with the .rpt file's name and the project namespace.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "OTReportingEngine2020.CReportBrokerageEquity.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Section1 to Section5 read ReportDefinition.Sections(0) to Sections(4) by position. A layout
    ''' with fewer sections makes the later accessors fail.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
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
    Public Shadows ReadOnly Property Parameter_BROKER_NAME() As CrystalDecisions.Shared.IParameterField
        Get
            ' Parameter positions here are BROKER_NAME 0, ACCOUNT_NAME 1, PERIODICITY 2, SYMBOL 3
            ' and REPORT_TITLE 4. Because the title is last in this layout, code that sets the
            ' title by index 0, as in the account reports, would write the broker name instead.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_ACCOUNT_NAME() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(1)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_PERIODICITY() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(2)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_SYMBOL() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(3)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(4)
        End Get
    End Property

End Class

<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportBrokerageEquity
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Each getter returns a constant and each setter ignores its value, so the caching policy
    ''' cannot be changed per instance.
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
            ' Uses the shared default timeout constant rather than a value specific to this
            ' report.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument _
            Implements ICachedReport.CreateReport
        ' Each call returns a new report whose Site is copied from this component, so the report
        ' joins the same container.
        Dim rpt As CReportBrokerageEquity = New CReportBrokerageEquity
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
