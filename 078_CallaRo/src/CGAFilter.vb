Option Strict Off
Option Explicit On

''' <summary>
''' Holds the approaches of genetic-algorithm filtering that CGAUserFilter.GAApproach takes.
''' </summary>
Public Class CGAFilter

    ''' <summary>
    ''' Iterative is 0 and Sequencial 1, the values CGAUserFilter documents.
    ''' </summary>
    Public Enum eGAApproaches
        Iterative = 0
        Sequencial = 1
    End Enum

End Class
