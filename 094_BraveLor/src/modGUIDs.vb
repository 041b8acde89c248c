''' <summary>
''' Holds fixed GUID strings as Friend constants, so any code in the same assembly can use them.
''' </summary>
Friend Module modGUIDs
    ' Interface related constants
    Friend Const CSystemsLibClassId As String = "C8248504-0C5E-4188-989A-CEC98BCF0D24"
    Friend Const CSystemsLibInterfaceId As String = "50459FE6-0523-490F-9D15-21B7BEE896CF"
    ''' <summary>
    ''' Like the others, stored without braces, in hyphenated hexadecimal form.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "032AC00D-8AA2-4F36-9DE0-D0413E571D0F"
End Module
