''' <summary>
''' FLT_FLOOR equals Single.MinValue, the most negative finite Single.
''' </summary>
Module modGeneral
'''========================================================================================================
'''Contains useful constants
'''========================================================================================================
''' <summary>
''' Used to check for negatively large numbers (like null floats)
''' </summary>
Public Const FLT_FLOOR As Single = Single.MinValue

End Module
