Imports CallaRo
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The part's helpers around the report engine: a report's data set from its schema, its data
''' source and database, and showing it in frmReport (or printing it). The module was in no folder
''' of the part and is written for this project from its callers (CPerformanceSummary,
''' CPerformanceDetail, CVoteline, CPatternReport, frmSymbolReport).
''' </summary>
Friend Module CCrystalUtils

    ''' <summary>
    ''' The schemas ship inside this assembly, each under its file name ("EvmeRen.Performance_Summary.xsd").
    ''' </summary>
    Friend Sub SetFromXMLSchema(ByVal oDataSet As DataSet, ByVal sSchemaName As String)
        Using oStream As IO.Stream = GetType(CCrystalUtils).Assembly.GetManifestResourceStream("EvmeRen." & sSchemaName)
            oDataSet.ReadXmlSchema(oStream)
        End Using
    End Sub

    Friend Sub SetDataSources(ByVal oReport As ReportDocument, ByVal oDataSet As DataSet)
        oReport.SetDataSource(oDataSet)
    End Sub

    ''' <summary>
    ''' Points the report at the database file sDBPath, from which it reads its tables.
    ''' </summary>
    Friend Sub ApplyConnectionInfo(ByVal oReport As ReportDocument, ByVal sUserID As String, ByVal sPassword As String, ByVal sDBPath As String)
        oReport.SetDatabaseLogon(sUserID, sPassword, sDBPath, "")
    End Sub

    ''' <summary>
    ''' Prints the report, or opens it in the report window (modal where bModal), with the sort
    ''' fields that window offers (field name to caption; Nothing for none).
    ''' </summary>
    Friend Sub ShowReport(ByVal oReport As ReportDocument, ByVal nReportType As enuReportTypes, ByVal sReportTitle As String, ByVal colSortFields As SortedList, ByVal bPrint As Boolean, ByVal bModal As Boolean)
        Dim ofrmReport As frmReport

        If bPrint Then
            oReport.PrintToPrinter(1, False, 0, 0)
            Exit Sub
        End If
        ofrmReport = New frmReport
        ofrmReport.Initialize(nReportType, oReport, sReportTitle, colSortFields)
        If bModal Then
            ofrmReport.ShowDialog()
            ofrmReport.Dispose()
        Else
            ofrmReport.Show()
        End If
    End Sub

End Module
