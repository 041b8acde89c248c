' Wraps the embedded patterns Crystal Reports layout in a typed ReportClass and a cache-facing
' component. The report class fixes the .rpt resource names and reaches five sections and a single
' title parameter by position. CachedCReportPatterns answers the cache framework with constant
' policy values. It creates a new report on each CreateReport call and gives that report its own
' Site.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Summary description for CReportPatterns.
''' </summary>

Public Class CReportPatterns
    Inherits ReportClass

	Public Sub New() 
		MyBase.New
	End Sub

	''' <summary>
	''' Short name of the embedded layout; assignments are discarded.
	''' </summary>
	Public Overrides Property ResourceName() As String 
		Get
			Return "CReportPatterns.rpt"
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
    ''' The base class loads the layout by this namespace-qualified resource name, so it must match
    ''' the embedded .rpt exactly.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "OTReportingEngine2020.CReportPatterns.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Section1 to Section5 read Sections(0) to Sections(4) by position. Browsable(False) and the
    ''' Hidden visibility keep them out of the property grid and designer-generated code.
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
    Public Shadows ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            ' REPORT_TITLE is the only mapped parameter and must stay first in the layout's
            ' parameter list to be returned here.
            Return MyBase.DataDefinition.ParameterFields(0)
        End Get
    End Property

End Class


<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportPatterns
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Every policy getter returns a constant and every setter is empty, so instances cannot change
    ''' the caching behaviour.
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
        Dim rpt As CReportPatterns = New CReportPatterns
        ' Copying the Site places the new report in the same container as this component; each
        ' call yields a separate report.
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
