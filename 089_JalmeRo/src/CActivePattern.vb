Imports CallaRo

''' <summary>
''' The pattern tag that the mouse selected on the chart: its record, its place among the tags that
''' end there, its direction, price and bar (TBO). A new instance is not selected. Written for this
''' project from CPatternPlotManager's calls.
''' </summary>
<ComClass(CActivePatternClassID, CActivePatternInterfaceID)>
Public Class CActivePattern
    Private mbSelected As Boolean
    Private mnEndRec As Integer
    Private mnPattern As Integer
    Private mnDirection As enuPatternDirection
    Private mfPriceLevel As Single
    Private mnEndTBO As Integer

    Friend Sub SetInformation(ByVal tAssistant As CPatternPlotManager.TypeAssistantInfo, ByVal nEndRec As Integer, ByVal nPattern As Integer, ByVal bSelected As Boolean)
        mnEndRec = nEndRec
        mnPattern = nPattern
        mbSelected = bSelected
        mnDirection = tAssistant.nDirection
        mfPriceLevel = tAssistant.fPrice
        mnEndTBO = tAssistant.nEndTBO
    End Sub

    Public ReadOnly Property Selected() As Boolean
        Get
            Return mbSelected
        End Get
    End Property

    Public ReadOnly Property EndRec() As Integer
        Get
            Return mnEndRec
        End Get
    End Property

    Public ReadOnly Property Pattern() As Integer
        Get
            Return mnPattern
        End Get
    End Property

    Public ReadOnly Property Direction() As enuPatternDirection
        Get
            Return mnDirection
        End Get
    End Property

    Public ReadOnly Property PriceLevel() As Single
        Get
            Return mfPriceLevel
        End Get
    End Property

    Public ReadOnly Property EndTBO() As Integer
        Get
            Return mnEndTBO
        End Get
    End Property
End Class
