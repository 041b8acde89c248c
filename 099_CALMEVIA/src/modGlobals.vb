Option Strict Off
Option Explicit On

''' <summary>
''' Internal module for VBA constants and variables.
''' </summary>
''' <remarks></remarks>
Public Module modGlobals

#Region "Licence string"

    ''' <summary>
    ''' Criteria Library key string
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const INI_TABLE As String = "INI"
    Friend Const LIBRARY_NAME As String = "Criteria Library"

#End Region

#Region "Constants"

    'Option Strict flag: True to set option strict
    Public Const OPTIONSTRICT As Boolean = False

#End Region

#Region "Global Variables"

    ''' <summary>
    ''' Compile in modSDKWrapper calls goIDE on both its success paths, so it must be set first or
    ''' those calls throw.
    ''' </summary>
    Public goIDE As CIDE

    Friend gnAppWindow As IntPtr

#End Region

End Module
