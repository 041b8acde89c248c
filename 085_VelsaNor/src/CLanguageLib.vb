' Shares three sorted lists of indicators and systems with other code in the assembly through
' Shared fields.
Option Strict Off
Option Explicit On
Imports ElriTor
Public Class CLanguageLib
	
	Friend Shared mcolIndicators As System.Collections.SortedList
	Friend Shared mcolIndicatorsByShortName As System.Collections.SortedList
	Friend Shared mcolSystemsByShortName As System.Collections.SortedList
	
	''' <summary>
	''' Though an instance method, it overwrites Shared fields, so the latest call replaces the
	''' lists for all instances.
	''' </summary>
	Public Sub InitSDK(ByVal colIndicators As System.Collections.SortedList, ByVal colIndicatorsByShortName As System.Collections.SortedList, ByVal colSystemsByShortName As System.Collections.SortedList)
		mcolIndicators = colIndicators
		mcolIndicatorsByShortName = colIndicatorsByShortName
		mcolSystemsByShortName = colSystemsByShortName
	End Sub
End Class
