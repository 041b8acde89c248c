Imports PelviLix.modPelviLix
Imports System.IO
Imports PelviLix
Imports PrilaVik.modCommandInterface
Imports CallaRo.modCallaRo

Public Module modPrimateUtils

   ''' <summary>
   ''' Only futures symbols are rewritten; every other symbol type comes back unchanged. A
   ''' continuous contract becomes its base followed by "..".
   ''' </summary>
   Public Function SymbolPrimateToDalriza(ByVal sSymbol As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String
      Select Case nSymbolType
         Case CallaRo.enuSymbolType.enuPrimateFuture
            If IsPrimateContinuousContract(sSymbol) Then
               Return GetPrimateContinuousContractBase(sSymbol) & ".."

            Else
               Return FutureContractPrimateToDalriza(sSymbol)

            End If

         Case Else
            Return sSymbol

      End Select
   End Function

   ''' <summary>
   ''' Builds base, month code and one year character. The year text must have at least two
   ''' characters because index 1 is read; a year of "24" appends only "4".
   ''' </summary>
   Public Function FutureContractPrimateToDalriza(ByVal sSymbol As String) As String
      Dim sBase As String
      Dim sMonth As String
      Dim sYear As String

      ParseFutureContract(sSymbol, sBase, sMonth, sYear)

      Return sBase & sMonth & sYear(1)

   End Function

   ''' <summary>
   ''' Only the first character is read, case-insensitively, using the standard futures month
   ''' letters. An empty string throws before the Select, and any other letter throws CException.
   ''' </summary>
   Public Function MonthCodeToCalendar(ByVal sMonthCode As String) As String
      Select Case Char.ToUpper(sMonthCode.Chars(0))
         Case "F" : Return "Jan"
         Case "G" : Return "Feb"
         Case "H" : Return "Mar"
         Case "J" : Return "Apr"
         Case "K" : Return "May"
         Case "M" : Return "Jun"
         Case "N" : Return "Jul"
         Case "Q" : Return "Aug"
         Case "U" : Return "Sep"
         Case "V" : Return "Oct"
         Case "X" : Return "Nov"
         Case "Z" : Return "Dec"
         Case Else : Throw New CException("Invalid month code: " & sMonthCode)
      End Select
   End Function

   'Added the following to download old continuous contract histories as they become 
   'unavailable. This is needed to scan a Continuous contract before it expires. Otherwise we will
   'be downloading history for the individual contracts because the CC contract history is no 
   'longer available.  Name the history file : contbase.base.CC in the /Temp/Filters dir. 
   'So for CL: use history file cl.cl.cc
   'IMPORTANT: make sure the history date doesn't add a day in ToDalriza. This happens if the bar
   'has an end time of 4:15 PM. Make sure the bar end time in my settings file is 4:00 PM below.
   Public Function LoadContinuousContractHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
      ' The base is the symbol minus its last two characters, so the symbol must be at least two
      ' characters long. Both the "/" form and the ".CC" form are loaded, and the one whose last
      ' bar is later wins. On equal last dates the longer history wins, and a full tie keeps the
      ' ".CC" history.
      Dim sCCSymbol As String = tSymbol.sSymbol.Substring(0, tSymbol.sSymbol.Length - 2)
      Dim atContBarsOld() As TypeBar
      Dim atContBarsNew() As TypeBar
      Dim nNumBarsNew, nNumBarsOld As Integer

      'First get the history for the new CC Symbol
      Dim sPCSymbol As String = "/" & sCCSymbol
      tSymbol.sSymbol = sPCSymbol
      LoadHistory(tSymbol, dEndDate, nMaxNumBars, atContBarsNew, nNumBarsNew)

      'Now get history for the old CC symbol
      Dim sTrueCCSymbol As String = sCCSymbol & ".CC"
      tSymbol.sSymbol = sTrueCCSymbol
      LoadHistory(tSymbol, dEndDate, nMaxNumBars, atContBarsOld, nNumBarsOld)

      'Now get the actual history to use. 
      If nNumBarsOld = 0 And nNumBarsNew = 0 Then
         ' Callers get an empty array, not Nothing, along with a False result.
         ReDim atBars(-1)
         nNumBars = 0
         Return False

      Else
         ' Order matters: an empty side loses first, then the later last bar date decides, then
         ' the bar count. The last-bar reads below are only reached once both counts are nonzero.
         If nNumBarsOld = 0 Then
            'The old symbol has expired.
            atBars = atContBarsNew
            nNumBars = nNumBarsNew

         ElseIf nNumBarsNew = 0 Then
            'The new symbol is not up to speed yet
            atBars = atContBarsOld
            nNumBars = nNumBarsOld

         ElseIf atContBarsOld(nNumBarsOld - 1).dDate > atContBarsNew(nNumBarsNew - 1).dDate Then
            'The new contract probably hasn't been updated yet
            atBars = atContBarsOld
            nNumBars = nNumBarsOld

         ElseIf atContBarsNew(nNumBarsNew - 1).dDate > atContBarsOld(nNumBarsOld - 1).dDate Then
            'The new contract is being used now, so use it
            atBars = atContBarsNew
            nNumBars = nNumBarsNew

         ElseIf nNumBarsNew > nNumBarsOld Then
            'We may not have old data so use the new instead
            atBars = atContBarsNew
            nNumBars = nNumBarsNew

         ElseIf nNumBarsOld > nNumBarsNew Then
            'We may not have the new contract data - go back to the old
            atBars = atContBarsOld
            nNumBars = nNumBarsOld

         Else
            'Either one should be fine - pick the old
            atBars = atContBarsOld
            nNumBars = nNumBarsOld
         End If
         Return True
      End If

   End Function

   'We can assume the continuous contract has been updated if we request history
   'from it's old symbol and its the most recent date that equals the newest date from the 
   'equivalent future contract.
   'IMPORTANT: make sure the history date doesn't add a day in ToDalriza. This happens if the bar
   'has an end time of 4:15 PM. Make sure the bar end time in my settings file is 4:00 PM below.
   Public Function DetermineContinuousContractEndDate(ByVal tSymbol As TypeSymbol, ByRef tCCSymbol As TypeSymbol, ByRef dEndDate As Date) As Boolean
      ' Loads the complete history of both forms, with no end date or bar limit, so each last bar
      ' is the newest available. tCCSymbol gets the chosen form and dEndDate its last bar date,
      ' using the same precedence as LoadContinuousContractHistory.
      Dim sCCSymbol As String = tSymbol.sSymbol.Substring(0, tSymbol.sSymbol.Length - 2)
      Dim sPCSymbol As String
      Dim sTrueCCSymbol As String
      Dim atContBarsOld() As TypeBar
      Dim atContBarsNew() As TypeBar
      Dim nNumBarsNew, nNumBarsOld As Integer

      'First get the history for the new CC Symbol
      tCCSymbol = tSymbol
      sPCSymbol = "/" & sCCSymbol
      tSymbol.sSymbol = sPCSymbol
      LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atContBarsNew, nNumBarsNew)

      'Now get history for the old CC symbol
      sTrueCCSymbol = sCCSymbol & ".CC"
      tSymbol.sSymbol = sTrueCCSymbol
      LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atContBarsOld, nNumBarsOld)

      'Now get the actual history to use. 
      If nNumBarsOld = 0 And nNumBarsNew = 0 Then
         ' Date.MinValue with False means neither form returned any bars.
         dEndDate = Date.MinValue
         Return False

      Else
         If nNumBarsOld = 0 Then
            'The old symbol has expired.
            tCCSymbol.sSymbol = sPCSymbol
            dEndDate = atContBarsNew(nNumBarsNew - 1).dDate

         ElseIf nNumBarsNew = 0 Then
            'The new symbol is not up to speed yet
            tCCSymbol.sSymbol = sTrueCCSymbol
            dEndDate = atContBarsOld(nNumBarsOld - 1).dDate

         ElseIf atContBarsNew(nNumBarsNew - 1).dDate > atContBarsOld(nNumBarsOld - 1).dDate Then
            'The new contract is up to speed but the CC is not, so use the new one
            tCCSymbol.sSymbol = sPCSymbol
            dEndDate = atContBarsNew(nNumBarsNew - 1).dDate

         ElseIf atContBarsOld(nNumBarsOld - 1).dDate > atContBarsNew(nNumBarsNew - 1).dDate Then
            'The old contract has expired, so use the CC from now on
            tCCSymbol.sSymbol = sTrueCCSymbol
            dEndDate = atContBarsOld(nNumBarsOld - 1).dDate

         ElseIf nNumBarsNew > nNumBarsOld Then
            'We may not have old data so use the new instead
            tCCSymbol.sSymbol = sPCSymbol
            dEndDate = atContBarsNew(nNumBarsNew - 1).dDate

         ElseIf nNumBarsOld > nNumBarsNew Then
            'We may not have all of the new contract data - go back to the old
            tCCSymbol.sSymbol = sTrueCCSymbol
            dEndDate = atContBarsOld(nNumBarsOld - 1).dDate

         Else
            'If we get to here then we have both new and old CC data up to the latest date for the new contract.
            'A good check would be to see what the current time is. This however will require to know when the 
            'exchange is closed, especially on bad days like Thanksgiving and Christmas. Hmmm. It might be better
            'to put this logic in the import history file for the daily scan task.
            tCCSymbol.sSymbol = sTrueCCSymbol
            dEndDate = atContBarsOld(nNumBarsOld - 1).dDate
         End If
         Return True
      End If

   End Function

End Module
