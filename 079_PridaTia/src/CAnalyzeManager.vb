''' <summary>
''' Relays analysis notifications from the OT utility to any number of subscribers. The constructor
''' registers this object with the utility, and subscribers join and leave through Notify and
''' UnNotify. NotifyVote and NotifyPattern forward each call, with all its arguments, to the
''' subscribers in ascending order of their names. The subscribers sit in a SortedList keyed by
''' Name, which is the only shared state. Dispose unsubscribes from the utility with the handle kept
''' from construction and then releases the list, so no other member may be called after it.
''' </summary>
Friend Class CAnalyzeManager
   Implements CallaRo.IAnalyzeManager, CallaRo.INSAnalyzeNotify

   ''' <summary>
   ''' Keyed by each subscriber's Name, and a SortedList yields its values in key order, which fixes
   ''' the order in which calls are forwarded.
   ''' </summary>
   Private mcolNotifees As SortedList
   Private moOTUtility As CallaRo.IOTUtility
   Private msHandle As String

   'Constructor. Subscribes to the analysis notifications.
   Friend Sub New(ByVal oOTUtility As CallaRo.IOTUtility)
      mcolNotifees = New SortedList
      moOTUtility = oOTUtility
      ' msHandle is passed here and later handed to UnSubscribeAnalyzeNotification in Dispose, so
      ' it must stay unchanged in between.
      moOTUtility.SubscribeAnalyzeNotification(Me, msHandle)
   End Sub

   ''' <summary>
   ''' Unsubscribes before releasing the list, so no notification can arrive once the list is gone.
   ''' </summary>
   Private Sub Dispose() Implements IDisposable.Dispose
      Dim oNotify As CallaRo.INSAnalyzeNotify

      moOTUtility.UnSubscribeAnalyzeNotification(msHandle)

      For Each oNotify In mcolNotifees.Values
         oNotify = Nothing
      Next

      moOTUtility = Nothing
      mcolNotifees = Nothing

      GC.SuppressFinalize(Me)
   End Sub

   Private Sub Notify(ByVal oNotify As CallaRo.INSAnalyzeNotify) Implements CallaRo.IAnalyzeManager.Notify
      ' Adding is skipped when the name is already present, so a second subscriber that reports
      ' the same Name is ignored and the first one keeps receiving calls.
      If Not mcolNotifees.Contains(oNotify.Name) Then mcolNotifees.Add(oNotify.Name, oNotify)
   End Sub

   Private Sub UnNotify(ByVal oNotify As CallaRo.INSAnalyzeNotify) Implements CallaRo.IAnalyzeManager.UnNotify
      ' Nothing, a subscriber without a name, and a name that is not in the list are all ignored.
      If oNotify Is Nothing Then Return
      If oNotify.Name Is Nothing Then Return

      If mcolNotifees.Contains(oNotify.Name) Then mcolNotifees.Remove(oNotify.Name)
   End Sub

   Public ReadOnly Property Name() As String Implements CallaRo.INSAnalyzeNotify.Name
      Get
         Return "BrokerEngine.CAnalysisManager"
      End Get
   End Property

   'Pass the vote on to every subscriber.
   Private Sub NotifyVote(ByVal sSymbol As String, _
                          ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal nSymbolType As CallaRo.enuSymbolType, _
                          ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                          ByVal nCompression As Short, _
                          ByVal sProfile As String, _
                          ByVal sStrategy As String, _
                          ByVal nCurrentSignal As Integer, _
                          ByVal nCurrentAdv As Short, _
                          ByVal nPreviousSignal As Integer, _
                          ByVal nPreviousAdv As Short, _
                          ByVal nCurrentSignalUnMasked As Integer, _
                          ByVal nPreviousSignalUnMasked As Integer, _
                          ByVal nCurrentSignalEnum As CallaRo.enuSignals, _
                          ByVal nPrevSignalEnum As CallaRo.enuSignals) Implements CallaRo.INSAnalyzeNotify.NotifyVote
      Dim oNotify As CallaRo.INSAnalyzeNotify

      ' A subscriber must not call Notify or UnNotify while this loop runs, since changing a
      ' SortedList during For Each makes the enumeration throw. An exception from one subscriber
      ' ends the loop, and subscribers later in name order miss that vote.
      For Each oNotify In mcolNotifees.Values
         oNotify.NotifyVote(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sProfile, sStrategy, nCurrentSignal, nCurrentAdv, nPreviousSignal, nPreviousAdv, nCurrentSignalUnMasked, nPreviousSignalUnMasked, nCurrentSignalEnum, nPrevSignalEnum)
      Next
   End Sub

   'Pass the patterns on to every subscriber.
   Private Sub NotifyPattern(ByVal sSymbol As String, _
                             ByVal sCountry As String, _
                             ByVal sExchange As String, _
                             ByVal nSymbolType As CallaRo.enuSymbolType, _
                             ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                             ByVal nCompression As Short, _
                             ByVal sProfile As String, _
                             ByRef tPatternInfo() As CallaRo.TypePatternInfo) Implements CallaRo.INSAnalyzeNotify.NotifyPattern
      Dim oNotify As CallaRo.INSAnalyzeNotify

      For Each oNotify In mcolNotifees.Values
         ' tPatternInfo is passed ByRef down the chain, so a subscriber that replaces the array
         ' hands the new one to every later subscriber and back to the caller.
         oNotify.NotifyPattern(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sProfile, tPatternInfo)
      Next
   End Sub

   ''' <summary>
   ''' Throttle notifications are accepted and not passed on to subscribers.
   ''' </summary>
   Private Sub NotifyThrottle() Implements CallaRo.INSAnalyzeNotify.NotifyThrottle
   End Sub
End Class
