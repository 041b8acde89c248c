''' <summary>
''' Holds, behind plain get/set properties, two genetic-algorithm objects and two rule arrays, one
''' of each for the long side and one for the short side. It also holds three dates that bound data
''' collection and analysis, and a trained flag for each side. No logic runs here: each property
''' only stores or returns its backing field. Callers that set the values are responsible for
''' keeping a GA, its rule array and its trained flag consistent. Arrays are stored and returned by
''' reference, so edits through a returned array show up in this object.
''' </summary>
Public Class CDynamicGA
    Private oLongGA As CGeneticAlgorithm

    Private oShortGA As CGeneticAlgorithm

    Private anLongRules() As CChromosome
    Private anShortRules() As CChromosome

    Private dStartDataCollection As Date
    Private dEndDataCollection As Date
    Private dEndAnalysis As Date

    Private bTrainedLong As Boolean
    Private bTrainedShort As Boolean


    Public Property LongGA() As CGeneticAlgorithm
        Get
            Return oLongGA
        End Get
        Set(ByVal value As CGeneticAlgorithm)
            oLongGA = value
        End Set
    End Property

    Public Property ShortGA() As CGeneticAlgorithm
        Get
            Return oShortGA
        End Get
        Set(ByVal value As CGeneticAlgorithm)
            oShortGA = value
        End Set
    End Property

    Public Property LongRules() As CChromosome()
        Get
            Return anLongRules
        End Get
        Set(ByVal value As CChromosome())
            anLongRules = value
        End Set
    End Property

    Public Property ShortRules() As CChromosome()
        Get
            Return anShortRules
        End Get
        Set(ByVal value As CChromosome())
            anShortRules = value
        End Set
    End Property

    Public Property StartDataCollection() As Date
        Get
            Return dStartDataCollection
        End Get
        Set(ByVal value As Date)
            dStartDataCollection = value
        End Set
    End Property

    Public Property EndDataCollection() As Date
        Get
            Return dEndDataCollection
        End Get
        Set(ByVal value As Date)
            dEndDataCollection = value
        End Set
    End Property

    Public Property EndAnalysis() As Date
        Get
            Return dEndAnalysis
        End Get
        Set(ByVal value As Date)
            dEndAnalysis = value
        End Set
    End Property

    Public Property TrainedLong() As Boolean
        Get
            Return bTrainedLong
        End Get
        Set(ByVal value As Boolean)
            bTrainedLong = value
        End Set
    End Property

    Public Property TrainedShort() As Boolean
        Get
            Return bTrainedShort
        End Get
        Set(ByVal value As Boolean)
            bTrainedShort = value
        End Set
    End Property
End Class
