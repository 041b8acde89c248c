Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Friend constants, so they are visible only inside this assembly and need no import elsewhere.
''' </summary>
Module modMain
    '-------------*NEW*----------------*NEW*----------------*NEW*----------------
    ' Changes to this module:
    '   1. In modMain, change the value assigned to PROJECT_NAME so that it
    '      is the same as the project name.
    '   2. Change the value assigned to PROJECT_NAMESPACE so that it is the same as the namespace
    '-------------*NEW*----------------*NEW*----------------*NEW*----------------

    Friend Const PROJECT_NAME As String = "Z3"
    Friend Const PROJECT_NAME_SHORT As String = "Z3"
    ''' <summary>
    ''' Must match the Namespace NSZ3 that every file of the project declares.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "NSZ3"
    Friend Const LOGFILE As String = "OT.log"

End Module
