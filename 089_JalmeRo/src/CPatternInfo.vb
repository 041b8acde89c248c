Imports CallaRo

''' <summary>
''' The final pattern of each strength (enuPriceStrong to enuPriceReversalWeak) at one bar: its
''' name or description, short name, strength, direction and end date, as CPatternManager's
''' GetAllPatterns and GetFinalPatterns fill it. Written for this project from those calls.
''' </summary>
<ComClass(CPatternInfoClassId, CPatternInfoInterfaceId)>
Public Class CPatternInfo
    Private masPattern(enuPatternPower.enuPriceReversalWeak) As String
    Private masDescription(enuPatternPower.enuPriceReversalWeak) As String
    Private masShortName(enuPatternPower.enuPriceReversalWeak) As String
    Private manStrength(enuPatternPower.enuPriceReversalWeak) As enuPatternPower
    Private manDirection(enuPatternPower.enuPriceReversalWeak) As enuPatternDirection
    Private madDate(enuPatternPower.enuPriceReversalWeak) As Date

    ''' <summary>
    ''' Clears every strength, so no final pattern is set.
    ''' </summary>
    Public Sub Reset()
        Array.Clear(masPattern, 0, masPattern.Length)
        Array.Clear(masDescription, 0, masDescription.Length)
        Array.Clear(masShortName, 0, masShortName.Length)
        Array.Clear(manStrength, 0, manStrength.Length)
        Array.Clear(manDirection, 0, manDirection.Length)
        Array.Clear(madDate, 0, madDate.Length)
    End Sub

    Public Property FinalPattern(ByVal nStrength As enuPatternPower) As String
        Get
            Return masPattern(nStrength)
        End Get
        Set(ByVal Value As String)
            masPattern(nStrength) = Value
        End Set
    End Property

    Public Property FinalDescription(ByVal nStrength As enuPatternPower) As String
        Get
            Return masDescription(nStrength)
        End Get
        Set(ByVal Value As String)
            masDescription(nStrength) = Value
        End Set
    End Property

    Public Property FinalShortName(ByVal nStrength As enuPatternPower) As String
        Get
            Return masShortName(nStrength)
        End Get
        Set(ByVal Value As String)
            masShortName(nStrength) = Value
        End Set
    End Property

    Public Property FinalStrength(ByVal nStrength As enuPatternPower) As enuPatternPower
        Get
            Return manStrength(nStrength)
        End Get
        Set(ByVal Value As enuPatternPower)
            manStrength(nStrength) = Value
        End Set
    End Property

    Public Property FinalDirection(ByVal nStrength As enuPatternPower) As enuPatternDirection
        Get
            Return manDirection(nStrength)
        End Get
        Set(ByVal Value As enuPatternDirection)
            manDirection(nStrength) = Value
        End Set
    End Property

    Public Property FinalDate(ByVal nStrength As enuPatternPower) As Date
        Get
            Return madDate(nStrength)
        End Get
        Set(ByVal Value As Date)
            madDate(nStrength) = Value
        End Set
    End Property
End Class
