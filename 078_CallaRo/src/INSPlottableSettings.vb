' Declares a COM-visible contract for a plottable object. It exposes the parameters the object was
' created with, and the default colour, style and width of each drawn line. Each of these comes
' both as a whole array and as a per-index read.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
<System.Runtime.InteropServices.Guid("D82C378D-01B2-4864-AE57-4CF1B1A91053")> _
Public Interface INSPlottableSettings

    'A list of parameters used to create a plottable object
    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    'Default parameter values to draw chart with
    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short

End Interface
