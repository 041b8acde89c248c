' Maps the embedded open-positions Crystal Reports layout onto a typed ReportClass. Fixed
' resource-name properties identify which .rpt the base class loads. Positional accessors expose
' five sections and three parameter fields of that layout.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

''' <summary>
''' Summary description for CReportBrokerageOpenPositions.
''' </summary>
Public Class CReportBrokerageOpenPositions
    Inherits ReportClass

	Public Sub New() 
		MyBase.New
	End Sub

	''' <summary>
	''' Short resource file name of the layout; the empty setter ignores assignments.
	''' </summary>
	Public Overrides Property ResourceName() As String 
		Get
			Return "CReportBrokerageOpenPositions.rpt"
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
    ''' Must equal the embedded resource's namespace-qualified name, or the base class cannot find
    ''' the layout.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "OTReportingEngine2020.CReportBrokerageOpenPositions.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Sections are looked up by position, Section1 through Section5 at indexes 0 to 4. A layout
    ''' with fewer sections makes the later accessors fail on the index.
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
            ' Parameter indexes mirror the .rpt order: REPORT_TITLE 0, Broker 1, Account_Name 2.
            ' Reordering parameters in the layout silently changes which field each accessor
            ' returns.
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

End Class
