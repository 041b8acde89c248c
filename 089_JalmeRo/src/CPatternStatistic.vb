''' <summary>
''' Carries a pattern's name together with two timestamps: the date of the last bar and the time the
''' pattern was last analyzed. The name is fixed at construction, while both dates can be updated
''' later through their setters.
''' </summary>
Friend Class CPatternStatistic

    Private msPatternName As String
    Private mdLastBarDate As Date
    Private mdLastAnalyzed As Date

    Sub New(ByVal sPatternName As String, _
            ByVal dLastBarDate As Date, _
            ByVal dLastAnalyzed As Date)

        msPatternName = sPatternName
        mdLastBarDate = dLastBarDate
        mdLastAnalyzed = dLastAnalyzed

    End Sub

    ReadOnly Property PatternName() As String
        Get
            PatternName = msPatternName
        End Get
    End Property

    Property LastBarDate() As Date
        Get
            LastBarDate = mdLastBarDate
        End Get
        Set(ByVal Value As Date)
            mdLastBarDate = Value
        End Set
    End Property

    Property LastAnalyzed() As Date
        Get
            LastAnalyzed = mdLastAnalyzed
        End Get
        Set(ByVal Value As Date)
            mdLastAnalyzed = Value
        End Set
    End Property

End Class
