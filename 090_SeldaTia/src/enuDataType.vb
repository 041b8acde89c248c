''' <summary>
''' The data a plottable is described for, which three candle patterns hand to InitializeDescription
''' in the place of the library id (as CType(0, enuDataType)): in no folder, written for this
''' project from those callers.
''' </summary>
Public Enum enuDataType
    enuDataTypePrice = 0
End Enum
