Imports System.Runtime.InteropServices

''' <summary>
''' The definition of a data series unit response to data updates.
''' </summary>
<Guid("2D026C63-0A4F-4CCA-8228-D71ABB55128B")> _
Public Interface IPeriod

    ''' <summary>
    ''' Periodicity and Compression describe the series this period produces. BasePeriodicity
    ''' and BaseCompression describe the underlying data it is built from. Parameters is ordered
    ''' for use as a key, so it must be built in a fixed order. Two periods with the same
    ''' settings must produce the same string, or anything keyed on it will treat them as
    ''' different periods.
    ''' </summary>
    ReadOnly Property Periodicity() As enuPeriodicity

    ''' <summary>
    ''' The compression to construct from the underlying data.
    ''' </summary>
    ReadOnly Property Compression() As Short

    ''' <summary>
    ''' The underlying data periodicity.
    ''' </summary>
    ReadOnly Property BasePeriodicity() As enuPeriodicity

    ''' <summary>
    ''' The underlying data compression.
    ''' </summary>
    ReadOnly Property BaseCompression() As Short

    ''' <summary>
    ''' Indicates whether this is an intraday period.
    ''' </summary>
    ReadOnly Property Intraday() As Boolean

    ''' <summary>
    ''' Indicates that the data period is in a time cycle.
    ''' </summary>
    ReadOnly Property TimeBased() As Boolean

    ''' <summary>
    ''' Indicates that the data is calculated through some transformation.
    ''' </summary>
    ReadOnly Property Calculated() As Boolean

    ''' <summary>
    ''' The set of parameters associated with this data period, in string form, ordered for use as a key.
    ''' </summary>
    ReadOnly Property Parameters() As String

    ''' <summary>
    ''' The longest form of the description.
    ''' </summary>
    Property Description() As String

    ''' <summary>
    ''' The longest form of the description in a translated language.
    ''' </summary>
    Property DescriptionTL() As String

    ''' <summary>
    ''' The second longest form of the description.
    ''' </summary>
    Property ShortDescription() As String

    ''' <summary>
    ''' The second longest form of the description in a translated language.
    ''' </summary>
    Property ShortDescriptionTL() As String

    ''' <summary>
    ''' The shortest form of description.
    ''' </summary>
    Property XShortDescription() As String

    ''' <summary>
    ''' The shortest form of description in a translated language.
    ''' </summary>
    Property XShortDescriptionTL() As String

    ''' <summary>
    ''' The number of bars to load for this period.
    ''' </summary>
    Property NumBarsToLoad() As Integer

End Interface
