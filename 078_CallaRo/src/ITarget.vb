''' <summary>
''' The chart's target graph (a price target drawn on the chart), as 096's option finder asks it
''' through IOTGraph.GetProperties for the points drawn (the id negated). Only the property ids
''' that the callers name; the chart is the host's.
''' </summary>
Public Interface ITarget
    Enum enuTargetProperty
        Points = 1
    End Enum
End Interface
