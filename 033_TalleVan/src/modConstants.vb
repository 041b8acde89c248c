Option Strict On
Option Explicit On

''' <summary>
''' These names are used to build type names, so they must follow any rename of the assembly or
''' namespace.
''' </summary>
Module modConstants
	' Do not change the assembly name it is defined in build step
	' These names are used throughout the code to build a type name sometimes
	' in code file names debug statements report which area of code is executing
	' (same as managed class name or implied name for code in modules).
	Friend Const PROJECT_NAME As String = "Exchange Manager Library" ' Must match the AssemblyTitle in AssemblyInfo.vb
	Friend Const PROJECT_NAME_SHORT As String = "ExchangeMgr" 'do not add the extension
	''' <summary>
	''' Must equal the Namespace statement used in these files.
	''' </summary>
	Friend Const PROJECT_NAMESPACE As String = "TalleVan"
	Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\VB60\Dlls\ExchangeMgr.snk"
	
End Module
