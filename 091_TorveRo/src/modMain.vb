''' <summary>
''' SeldaTia4 module.
''' </summary>
Module modMain

    ' ------------------------------------------
    ' PROJECT IDENTITY
    ' ------------------------------------------

    Friend Const PROJECT_NAME As String = "Patterns Library 4"

    Friend Const PROJECT_NAME_SHORT As String = "Patterns4"

    ''' <summary>
    ''' PROJECT_NAMESPACE holds SeldaTia4, not TorveRo, the namespace these modules are declared in;
    ''' the two are independent values.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "SeldaTia4"

    ' ------------------------------------------
    ' BUILD IDENTITY
    ' ------------------------------------------

    ' PROJECT_ASSEMBLY_KEY
    ' Contents:     The name of the SNK file that contains the PRIVATE and
    '               public PUBLIC part of the project's Strong Name key.
    ' Changes on:   Should NEVER change.

    Friend Const PROJECT_ASSEMBLY_KEY As String = ("C:\Dev\BriviNor\Dlls\Patterns4.snk")

End Module
