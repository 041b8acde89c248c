' Declares the database-type codes and a private holder of five sorted lists for quote,
' correction, cache-correction, split and dividend files. Each list is exposed by a read-only
' property that returns the live list itself, so callers fill and clear it in place while the
' reference can never be swapped.
Option Explicit On
Option Strict On

Imports CallaRo.Config
Imports CallaRo.Err
Imports CallaRo.File
Imports CallaRo.Fundamentals
Imports CallaRo.SymbolMaster
Imports PelviLix
Imports DorteZo
Imports ReturnsDict = System.Collections.Generic.Dictionary(Of Date, Double)

Partial Public Class CFileDatabase
	Inherits COmniDatabase

	''' <summary>
	''' Numbering skips 0, so an unassigned enuDatabaseType variable, which defaults to 0, matches
	''' none of these members.
	''' </summary>
	Public Enum enuDatabaseType
		enuInvalid = -1
		enuWorking = 1
		enuOriginalV1 = 2
		enuOriginal = 3
		enuInstall = 4
	End Enum

	Private Class CCachedData
		Private moListQuoteFiles As New SortedList()
		Private moListCorrectionFiles As New SortedList()
		Private moListCacheCorrectionFiles As New SortedList()
		Private moListSplitFiles As New SortedList()
		Private moListDividendFiles As New SortedList()

		Public ReadOnly Property QuoteFiles() As SortedList
			Get
				Return moListQuoteFiles
			End Get
		End Property

		Public ReadOnly Property CorrectionFiles() As SortedList
			Get
				Return moListCorrectionFiles
			End Get
		End Property

		Public ReadOnly Property CacheCorrectionFiles() As SortedList
			Get
				Return moListCacheCorrectionFiles
			End Get
		End Property

		Public ReadOnly Property SplitFiles() As SortedList
			Get
				Return moListSplitFiles
			End Get
		End Property

		Public ReadOnly Property DividendFiles() As SortedList
			Get
				Return moListDividendFiles
			End Get
		End Property
	End Class

End Class
