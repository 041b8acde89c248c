''' <summary>
''' Pairs one symbol string with a long-side and a short-side CMatrix, each with its own trained
''' flag. Every property reads or writes its field directly, with no checks, so a flag can be True
''' while its matrix is still Nothing.
''' </summary>
Public Class CSymbolMatrix

#Region "Member Variables"
   Private oLongMatrix As CMatrix
   Private oShortMatrix As CMatrix
   Private sSymbol As String

   ''' <summary>
   ''' Starts False and changes only through TrainedLong; setting LongMatrix leaves it unchanged.
   ''' </summary>
   Private bTrainedLong As Boolean

   Private bTrainedShort As Boolean
#End Region

#Region "Properties"
   Public Property LongMatrix() As CMatrix
      Get
         LongMatrix = oLongMatrix
      End Get
      Set
         oLongMatrix = value
      End Set
   End Property

   Public Property ShortMatrix() As CMatrix
      Get
         ShortMatrix = oShortMatrix
      End Get
      Set
         oShortMatrix = value
      End Set
   End Property

   Public Property Symbol() As String
      Get
         Symbol = sSymbol
      End Get
      Set
         sSymbol = value
      End Set
   End Property

   Public Property TrainedLong() As Boolean
      Get
         TrainedLong = bTrainedLong
      End Get
      Set
         bTrainedLong = value
      End Set
   End Property

   Public Property TrainedShort() As Boolean
      Get
         TrainedShort = bTrainedShort
      End Get
      Set
         bTrainedShort = value
      End Set
   End Property

#End Region

End Class
