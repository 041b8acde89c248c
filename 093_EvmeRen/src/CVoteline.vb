' Shows the voteline and voteline summary reports from a database file in the application folder.
' GenerateReport dispatches on the report type to one of two private methods. Each creates a
' CReportVoteline, connects it to msDBPath with the "Admin" login, and passes it to
' CCrystalUtils.ShowReport with its own type and title.
Imports CallaRo
Imports CallaRo.Enumerations
Imports CallaRo.Constants
Imports PelviLix.modAppUtils
Imports PelviLix.modErrorHandler
Imports PrilaVikStoreAPI.CDataStore
Imports PelviLix.CBoolQueue
Imports CallaRo.Types.CReportInfo

<ComClass("526EAE48-912C-4259-B95B-BB641EE0C21D", "221B5A9D-7EB2-4BBC-A658-3500B8B5CA54")>
Public Class CVoteline

   Private Const TITLE_VOTELINE_REPORT As String = "Voteline Report"
   Private Const TITLE_VOTELINE_SUMMARY As String = "Voteline Summary Report"
   Private Const REPORT_SYMBOL_VOTELINE_DB As String = "voterept.mdb"

   ''' <summary>
   ''' Set per instance from AppPath plus the same file name as REPORT_SYMBOL_VOTELINE_DB.
   ''' </summary>
   Private msDBPath As String = PelviLix.modAppUtils.AppPath & "\voterept.mdb"

#Region " COM Interface Implementation (aliases) "

   ''' <summary>
   ''' Any other report type matches no Case, so the function returns the default False.
   ''' </summary>
   Public Function GenerateReport(nReportType As enuReportTypes, bPrint As Boolean) As Boolean
      Select Case nReportType
         Case enuReportTypes.VOTELINE
            Return GenerateVotelineReport(bPrint)
         Case enuReportTypes.VOTELINE_SUMMARY
            Return GenerateVotelineSummary(bPrint)
      End Select
   End Function

#End Region

   Private Function GenerateVotelineReport(bPrint As Boolean) As Boolean

      Dim oReportVoteline As CReportVoteline = New CReportVoteline

      ' The connection is applied before ShowReport, so the report reads from msDBPath.
      CCrystalUtils.ApplyConnectionInfo(oReportVoteline, "Admin", "", msDBPath)
      CCrystalUtils.ShowReport(oReportVoteline, enuReportTypes.VOTELINE, TITLE_VOTELINE_REPORT, Nothing, bPrint, True)
      Return True

   End Function

   Private Function GenerateVotelineSummary(bPrint As Boolean) As Boolean

      Dim oReportVoteline As CReportVoteline = New CReportVoteline

      CCrystalUtils.ApplyConnectionInfo(oReportVoteline, "Admin", "", msDBPath)
      ' Uses the same report class as the detail report; only the type and title passed to
      ' ShowReport differ.
      CCrystalUtils.ShowReport(oReportVoteline, enuReportTypes.VOTELINE_SUMMARY, TITLE_VOTELINE_SUMMARY, Nothing, bPrint, True)
      Return True

   End Function

End Class
