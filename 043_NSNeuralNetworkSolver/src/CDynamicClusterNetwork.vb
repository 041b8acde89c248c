''' <summary>
''' Holds a pair of CNeuralNetwork objects, labelled long and short, with three dates, an integer, a
''' symbol string and one trained flag per network, all exposed through plain read-write properties
''' that do no validation or computation.
''' </summary>
Public Class CDynamicClusterNetwork
#Region "Member"
    ''' <summary>
    ''' Both networks are Nothing until assigned; the setters store the reference they are given, so
    ''' a caller that keeps it shares the same object.
    ''' </summary>
    Private oLongNeuralNetwork As CNeuralNetwork
    Private oShortNeuralNetwork As CNeuralNetwork

    ''' <summary>
    ''' No ordering among the three dates is checked here; each holds Date's default value until
    ''' set.
    ''' </summary>
    Private dStartDataCollection As Date
    Private dEndDataCollection As Date
    Private dEndAnalysis As Date
    Private nIndividual As Integer
    Private sSymbol As String

    ''' <summary>
    ''' These flags are independent of the network fields: assigning a network neither sets nor
    ''' clears them, so callers must keep them in step.
    ''' </summary>
    Private bTrainedLong As Boolean
    Private bTrainedShort As Boolean
#End Region
#Region "Property"
    Public Property LongNeuralNetwork As CNeuralNetwork
        Get
            Return oLongNeuralNetwork
        End Get
        Set(value As CNeuralNetwork)
            oLongNeuralNetwork = value
        End Set
    End Property

    Public Property ShortNeuralNetwork As CNeuralNetwork
        Get
            Return oShortNeuralNetwork
        End Get
        Set(value As CNeuralNetwork)
            oShortNeuralNetwork = value
        End Set
    End Property

    Public Property StartDataCollection As Date
        Get
            Return dStartDataCollection
        End Get
        Set(value As Date)
            dStartDataCollection = value
        End Set
    End Property

    Public Property EndDataCollection As Date
        Get
            Return dEndDataCollection
        End Get
        Set(value As Date)
            dEndDataCollection = value
        End Set
    End Property

    Public Property EndAnalysis As Date
        Get
            Return dEndAnalysis
        End Get
        Set(value As Date)
            dEndAnalysis = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, and zero is returned if it was never set.
    ''' </summary>
    Public Property Individual As Integer
        Get
            Return nIndividual
        End Get
        Set(value As Integer)
            nIndividual = value
        End Set
    End Property

    Public Property Symbol As String
        Get
            Return sSymbol
        End Get
        Set(value As String)
            ' Nothing is stored and returned unchanged, so readers of Symbol must allow for it.
            sSymbol = value
        End Set
    End Property

    Public Property TrainedLong As Boolean
        Get
            Return bTrainedLong
        End Get
        Set(value As Boolean)
            bTrainedLong = value
        End Set
    End Property

    Public Property TrainedShort As Boolean
        Get
            Return bTrainedShort
        End Get
        Set(value As Boolean)
            bTrainedShort = value
        End Set
    End Property
#End Region
End Class
