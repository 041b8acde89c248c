' Wraps the embedded closed-positions Crystal Reports layout in a typed ReportClass and pairs it
' with a cache-facing component. The report class fixes which .rpt resource is loaded. It maps
' five sections and five parameter fields to named accessors by their position in the layout.
' CachedCReportBrokerageClosedPositions states a fixed caching policy to the report framework, and
' its CreateReport returns a fresh report each time. The property setters accept values and
' discard them.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Summary description for CReportBrokerageClosedPositions.
''' </summary>
Public Class CReportBrokerageClosedPositions
    Inherits ReportClass

	Public Sub New() 
		MyBase.New
	End Sub

	''' <summary>
	''' Short name of the embedded layout file; assignments are dropped by the empty setter.
	''' </summary>
	Public Overrides Property ResourceName() As String 
		Get
			Return "CReportBrokerageClosedPositions.rpt"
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
    ''' Must equal the manifest name of the embedded .rpt, namespace prefix included. Otherwise the
    ''' base class cannot locate the layout when the report is loaded.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "OTReportingEngine2020.CReportBrokerageClosedPositions.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Sections are taken by zero-based position, so Section1 through Section5 map to indexes 0
    ''' through 4. Reordering or removing sections in the designer shifts what these accessors
    ''' return, and missing sections cause index failures.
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
            ' Parameter indexes follow the parameter order stored in the .rpt: title 0, Broker 1,
            ' Account_Name 2, Begin_Date 3, End_Date 4. For example, a date range is filled
            ' through fields 3 and 4. Swapping them in the layout would silently swap the begin
            ' and end dates.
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


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_Account_Name() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(2)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_Begin_Date() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(3)
        End Get
    End Property


    <Browsable(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Parameter_End_Date() As CrystalDecisions.Shared.IParameterField
        Get
            Return MyBase.DataDefinition.ParameterFields(4)
        End Get
    End Property

End Class

<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportBrokerageClosedPositions
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' IsCacheable always answers True, and an assigned value is ignored.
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
            ' Reports False to the caching framework; the empty setter keeps this fixed.
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan _
        Implements ICachedReport.CacheTimeOut
        Get
            ' The timeout comes from the shared CachedReportConstants value, so it changes
            ' together with every other report that reads that constant.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument _
            Implements ICachedReport.CreateReport
        ' Creates a separate report instance per call and copies this component's Site to it. That
        ' places the report in the same container as the component that built it.
        Dim rpt As CReportBrokerageClosedPositions = New CReportBrokerageClosedPositions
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
