''' <summary>
''' Bin methods auto 0, equal size 1, custom 2, plus aliases.
''' </summary>
Public Enum enuMTVisionBinMethod
    enuAuto = 0
    enuEqualSize = 1
    enuCustom = 2
    AUTOMATIC = enuAuto
    bmAuto = enuAuto
    CUSTOM_BOUNDARIES = enuCustom
    EQUAL_BIN_SIZE = enuEqualSize
End Enum
