''' <summary>
''' Holds the name of the trace text file used by this library.
''' </summary>
Friend Module modGeneral

    '-------------------------------------------------------------------------------
    ' Strings - Change these as needed
    '-------------------------------------------------------------------------------

    Public Const VBTRACETXTFILE = "IntrinsicTrend2.txt"

End Module
