' Holds the assembly's identifying GUID as a single friend constant.
Option Strict On
Option Explicit On

Friend Module modGUIDs

	Friend Const ASSEMBLY_GUID As String = "16349AE0-DEFC-4576-83A0-2012408C0C88"

End Module
