' Connects the app to a remote SOAP service for genetic-algorithm runs. It uploads per-input
' statistics for a run, pages all stored inputs back down into a sorted list, asks whether a
' server feature is enabled, and uploads one high-quality rule as an XML document. Each method
' creates its own client from the "GaltaToSoap" endpoint configuration and tags requests with the
' global customer number. The rule upload also reads data-filter tables from the Access database
' at the strategy path.
Imports PelviLix
Imports CallaRo

Public Class CGAServer
    Private Const OT_SITE_KEY As String = "YOUR_SITE_KEY"

#Region "Saving/Downloading Input Statistics"

    ''' <summary>
    ''' Selects which server table a call works on; the member's integer value is what the SOAP
    ''' calls receive as the table ID.
    ''' </summary>
    Public Enum enuTable
        enuDirty = 1
        enuClean = 2
        enuHans = 3
        ' The table LoadInternalSettings names as the default for saving and downloading
        enuAGATS = 4
    End Enum

    ''' <summary>
    ''' Callback used by SaveInputStatsToServer to report upload progress text to the caller.
    ''' </summary>
    Friend Delegate Sub DelegateDisplayStatus(ByVal sStatus As String)

    ''' <summary>
    ''' Stores one run's input statistics for the chosen direction. The run ID is ByRef: a caller
    ''' passing 0 gets back the ID the server creates, which it can pass again later to replace that
    ''' run's statistics.
    ''' </summary>
    Friend Shared Sub SaveInputStatsToServer(ByVal nTableID As enuTable, ByRef nRunID As Int32, ByVal atGenes() As modAITypes.TypeInput, ByVal bLong As Boolean, ByVal sStrategy As String, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Int32, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Int32, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Int32, ByVal nNumIterations As Int32, ByVal nNumDataSamples As Int32, ByVal nNumRules As Int32, ByVal delDisplayStatus As DelegateDisplayStatus)
        Dim ows_client As New GaltaTo.GaltaToSoapClient("GaltaToSoap")
        Dim nIdx As Integer

        ' An unset Date equals Date's default value; both period ends are then replaced by the
        ' fixed date on the same line, so the server never receives the minimum date.
        If dTrainingPeriodStart = Nothing Then dTrainingPeriodStart = #1/1/1970#
        If dTrainingPeriodEnd = Nothing Then dTrainingPeriodEnd = #1/1/1970#

        ' A new run is registered with all its settings. An existing run has its old statistics
        ' deleted first, so uploading again replaces them rather than adding duplicate rows.
        If nRunID = 0 Then
            nRunID = ows_client.GACreateRunIDEx(nTableID, goGlobals.CustNum, goProfile.Name, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules)
        Else
            'Delete all input stats with the same run id.
            ows_client.GADeleteInputStatsEx(nTableID, nRunID, goGlobals.CustNum)
        End If


        For nIdx = 0 To atGenes.Length - 1
            ' The counter runs to Length - 1, so 10 genes show 0/9 through 9/9. It is reported for
            ' every gene, including those filtered out below.
            delDisplayStatus("Uploading input statistics to the server " & nIdx & "/" & atGenes.Length - 1)
            With atGenes(nIdx)
                ' By De Morgan this is true when the type is eMeasurement, eSignalNoCurrent,
                ' eTradeFilter or ePTR; every other input type is not uploaded.
                If Not (.nType <> modAITypes.enuAIMeasurementType.eMeasurement AndAlso _
                    .nType <> modAITypes.enuAIMeasurementType.eSignalNoCurrent AndAlso _
                    .nType <> modAITypes.enuAIMeasurementType.eTradeFilter) OrElse _
                   .nType = modAITypes.enuAIMeasurementType.ePTR Then
                    ' Genes never iterated in the chosen direction are skipped, so only inputs
                    ' with statistics for that side reach the server.
                    If If(bLong, .nIterationsLong, .nIterationsShort) > 0 Then
                        ' Null strings become empty strings, and tabs and vertical tabs are
                        ' removed from the formula. Each statistic is taken from the Long or Short
                        ' field according to bLong.
                        ows_client.GASaveInputStatsEx(nTableID, nRunID, bLong, If(.sFormula Is Nothing, "", .sFormula.Replace(vbTab, "").Replace(vbVerticalTab, "")), .nType, If(.sSymbol Is Nothing, "", .sSymbol), .bRequired, If(.sCondition Is Nothing, "", .sCondition), TimeframeToString(.nTimeframe), If(bLong, .nIterationsLong, .nIterationsShort), If(bLong, .nUsedLong, .nUsedShort), If(bLong, .nRemovedLong, .nRemovedShort), If(bLong, .dDeltaPPTLong, .dDeltaPPTShort), If(bLong, .dStDevPPTLong, .dStDevPPTShort), If(bLong, .dDeltaHRLong, .dDeltaHRShort), If(bLong, .dStDevHRLong, .dStDevHRShort), If(bLong, .dDeltaECLong, .dDeltaECShort), If(bLong, .dStDevECLong, .dStDevECShort))
                    End If
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Downloads every stored input for one direction, keyed by input hash, by repeatedly asking
    ''' for pages of up to 1000 rows.
    ''' </summary>
    Friend Shared Function DownloadInputs(ByVal nTableID As enuTable, ByVal bLong As Boolean) As System.Collections.Generic.SortedList(Of String, CInputTracking)
        Dim ows As New GaltaTo.GaltaToSoapClient("GaltaToSoap")
        Dim colResults As New Generic.SortedList(Of String, CInputTracking)
        Dim oInput As CInputTracking, x As Integer
        Dim asFormula As GaltaTo.ArrayOfString = Nothing, asSymbol As GaltaTo.ArrayOfString = Nothing
        Dim asCondition As GaltaTo.ArrayOfString = Nothing, anType As GaltaTo.ArrayOfInt = Nothing, asInputHash As GaltaTo.ArrayOfString = Nothing, afDeltaPPT As GaltaTo.ArrayOfFloat = Nothing
        Dim anIterations As GaltaTo.ArrayOfInt = Nothing, afDeltaHR As GaltaTo.ArrayOfFloat = Nothing, anUsed As GaltaTo.ArrayOfInt = Nothing
        Dim afDeltaEC As GaltaTo.ArrayOfFloat = Nothing, anRemoved As GaltaTo.ArrayOfInt = Nothing, nResults As Integer = 0
        Dim sCurrHash As String = ""

        Do
            ' The count is added only after the first page arrives, so the progress text starts
            ' without a number and then shows the running total.
            goProcess.ProcessMajor = "Downloading Server Inputs (" & If(bLong, "Longs", "Shorts") & ")" & If(colResults.Count > 0, ": " & colResults.Count, "")
            goProcess.DoEvents(False)

            ' The call fills the parallel arrays and returns how many rows they hold. The last
            ' hash seen is passed back so each request continues from where the previous page
            ' ended; an empty hash starts from the beginning.
            nResults = ows.GAGetInputsEx(nTableID, 1000, bLong, sCurrHash, asFormula, asSymbol, asCondition, anType, asInputHash, afDeltaPPT, anIterations, afDeltaHR, anUsed, afDeltaEC, anRemoved)

            For x = 0 To nResults - 1
                oInput = New CInputTracking(asInputHash(x), bLong, asFormula(x), asSymbol(x), asCondition(x), CType(anType(x), modAITypes.enuAIMeasurementType), afDeltaPPT(x), anIterations(x), afDeltaHR(x), anUsed(x), afDeltaEC(x), anRemoved(x))

                ' SortedList.Add throws if the same hash arrives twice, so overlapping pages would
                ' stop the download with an exception.
                colResults.Add(oInput.msInputHash, oInput)

                sCurrHash = oInput.msInputHash
            Next
        Loop While nResults > 0

        Return colResults
    End Function

    ''' <summary>
    ''' Formats a bar offset relative to now: 0 gives "Current", 3 gives "Current +3", -2 gives
    ''' "Current -2".
    ''' </summary>
    Private Shared Function TimeframeToString(ByVal nTimeframe As Int32) As String
        Dim sResults As String = "Current"

        If nTimeframe > 0 Then
            sResults &= " +" & nTimeframe
        ElseIf nTimeframe < 0 Then
            sResults &= " -" & Math.Abs(nTimeframe)
        End If

        Return sResults
    End Function

#End Region

    ''' <summary>
    ''' Returns the server's answer for the current customer and ID, sent together with the site key
    ''' constant.
    ''' </summary>
    Public Shared Function NCLubServerEnabled() As Boolean
        Dim ows As New GaltaTo.GaltaToSoapClient("GaltaToSoap")

        Return ows.NClubServerEnabled(goGlobals.CustNum, goGlobals.DalrizaId, OT_SITE_KEY)
    End Function

    ''' <summary>
    ''' Serializes one rule, its training settings, its active genes and the strategy's data filters
    ''' into an XML string, then uploads it with summary fields and a plain-text list of the genes
    ''' that fired.
    ''' </summary>
    Public Shared Sub UploadHighQualityRuleToServer(bLong As Boolean, oRule As CChromosome, sPath As String, sName As String, sTimeFrame As String, sFitnessType As String, nDataSetValidationMethod As CGADataSet.EnumDataSetMethod, nNumValidationDataSets As Integer, nValidationTrainingNumBars As Integer, nValidateNumBars As Integer, dTrainingPeriodStart As Date, dTrainingPeriodEnd As Date, nNumSymbols As Integer, nNumDataSamples As Integer, nDiscretization As Integer, colGeneMapping As SortedList(Of Integer, Integer), atGenes() As modAITypes.TypeInput, afGrid(,) As Single)
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer, nNumActiveGenes As Integer, x As Integer, nGeneIdx As Integer
        Dim xml As Xml.XmlWriter
        Dim sRuleXMLConverted As String, j As Integer
        Dim sGenesFired As String = "", sQuery As String, nNumDataFilters As Integer
        Dim sw As New System.IO.StringWriter(sb)

        ' First pass counts active genes so NumGenes can be written before the gene elements.
        ' Genes whose signal type matches the chosen direction are skipped. colGeneMapping turns a
        ' gene number into a 1-based slot in oRule.Genes, and a slot holding -1 is inactive.
        For x = 0 To atGenes.Length - 1
            If atGenes(x).nSignal = If(bLong, modAITypes.enuAISignalType.eLong, modAITypes.enuAISignalType.eShort) Then Continue For

            i = colGeneMapping(atGenes(x).nNumber) - 1
            If oRule.Genes(i) <> -1 Then nNumActiveGenes += 1
        Next

        Using sw
            xml = System.Xml.XmlWriter.Create(sw)
            xml.WriteStartDocument()
            xml.WriteStartElement("Rule")
            xml.WriteStartElement("Training")
            xml.WriteAttributeString("StrategyName", System.IO.Path.GetFileNameWithoutExtension(sPath))
            xml.WriteAttributeString("Validation_Method", nDataSetValidationMethod.ToString)
            xml.WriteAttributeString("nNumValidationPeriods", nNumValidationDataSets.ToString)
            xml.WriteAttributeString("Validation_TrainingNumBars", nValidationTrainingNumBars.ToString)
            xml.WriteAttributeString("Validation_ValidationNumBars", nValidateNumBars.ToString)
            xml.WriteAttributeString("Long", oRule.mbLong.ToString)
            xml.WriteAttributeString("NumDataSamples", nNumDataSamples.ToString)
            xml.WriteAttributeString("NumSymbols", nNumSymbols.ToString)
            xml.WriteAttributeString("TimeFrame", sTimeFrame)
            xml.WriteAttributeString("FitnessType", sFitnessType)
            xml.WriteAttributeString("TrainingPeriodStart", dTrainingPeriodStart.ToString)
            xml.WriteAttributeString("TrainingPeriodEnd", dTrainingPeriodEnd.ToString)
            xml.WriteEndElement()
            ' The newline strings are written as text between elements, so each section starts on
            ' its own line in the stored XML.
            xml.WriteString(vbNewLine)

            xml.WriteStartElement("RuleStats")
            xml.WriteAttributeString("APR", oRule.APR.ToString)
            xml.WriteAttributeString("AvgBarsInTrade", oRule.AvgBarsInTrade.ToString)
            xml.WriteAttributeString("EC", oRule.EC.ToString)
            xml.WriteAttributeString("Excursion", oRule.Excursion.ToString)
            xml.WriteAttributeString("HitRate", oRule.HitRate.ToString)
            xml.WriteAttributeString("Hits", oRule.Hits.ToString)
            xml.WriteAttributeString("NumActiveGenes", oRule.NumActiveGenes.ToString)
            xml.WriteAttributeString("Profit", oRule.Profit.ToString)

            xml.WriteAttributeString("SignalToNoiseRatio", oRule.SignalToNoiseRatio.ToString)
            xml.WriteAttributeString("StandardDeviation", oRule.StandardDeviation.ToString)
            xml.WriteAttributeString("Uniqueness", oRule.Uniqueness.ToString)
            xml.WriteAttributeString("WildersRisk", oRule.WildersRisk.ToString)
            xml.WriteEndElement()
            xml.WriteString(vbNewLine)

            xml.WriteStartElement("Genes")
            xml.WriteAttributeString("NumGenes", nNumActiveGenes.ToString)
            xml.WriteAttributeString("Discretization", nDiscretization.ToString)
            xml.WriteString(vbNewLine)
            For i = 0 To atGenes.Length - 1
                If atGenes(i).nSignal = If(bLong, modAITypes.enuAISignalType.eLong, modAITypes.enuAISignalType.eShort) Then Continue For

                ' Same mapping as the counting pass. x also selects the row of afGrid, so the grid
                ' must be indexed like oRule.Genes.
                x = colGeneMapping(atGenes(i).nNumber) - 1

                If oRule.Genes(x) <> -1 Then
                    ' Gene elements are numbered consecutively over active genes only; e.g. if the
                    ' second mapped gene is inactive, the third becomes Gene_1.
                    xml.WriteStartElement("Gene_" & nGeneIdx)
                    xml.WriteAttributeString("Bin", oRule.Genes(x).ToString)
                    xml.WriteAttributeString("GeneType", CInt(atGenes(i).nType).ToString)
                    xml.WriteAttributeString("GeneFormula", If(atGenes(i).sFormula Is Nothing, "", atGenes(i).sFormula.Replace(vbTab, "").Replace(vbVerticalTab, "")))
                    xml.WriteAttributeString("GeneSymbol", atGenes(i).sSymbol)
                    xml.WriteAttributeString("Timeframe", atGenes(i).nTimeframe.ToString)
                    xml.WriteAttributeString("Tolerance", atGenes(i).nTolerance.ToString)
                    xml.WriteAttributeString("Condition", atGenes(i).sCondition)
                    xml.WriteAttributeString("FrequencyDomain", atGenes(i).sFrequencyDomain)
                    If atGenes(i).nType = modAITypes.enuAIMeasurementType.eMeasurement Then
                        ' Measurement genes store nDiscretization - 1 bin boundaries; with
                        ' nDiscretization = 4 this writes Grid_0 to Grid_2 from afGrid(x, 0..2).
                        For j = 0 To nDiscretization - 2
                            xml.WriteAttributeString("Grid_" & j, afGrid(x, j).ToString)
                        Next
                    End If
                    If atGenes(i).oSystem IsNot Nothing Then
                        ' oSystem is cast to CPlottableBase each time it is used, so a system of
                        ' another type makes the cast throw.
                        xml.WriteAttributeString("SystemName", CType(atGenes(i).oSystem, CPlottableBase).Name)

                        xml.WriteStartElement("SystemParameters")
                        xml.WriteAttributeString("NumParameters", CType(atGenes(i).oSystem, CPlottableBase).NumParameters.ToString)
                        For j = 0 To CType(atGenes(i).oSystem, CPlottableBase).NumParameters - 1
                            xml.WriteAttributeString("Param_" & j, CType(atGenes(i).oSystem, CPlottableBase).ParameterValue(j).ToString)
                        Next
                        xml.WriteEndElement()
                    End If

                    xml.WriteEndElement()
                    xml.WriteString(vbNewLine)

                    ' Builds "formula:bin; " pairs in the same cleaned form as GeneFormula, sent
                    ' to the server beside the XML.
                    sGenesFired &= If(atGenes(i).sFormula Is Nothing, "", atGenes(i).sFormula.Replace(vbTab, "").Replace(vbVerticalTab, "")) & ":" & oRule.Genes(x) & "; "
                    nGeneIdx += 1
                End If
            Next
            xml.WriteEndElement()
            xml.WriteString(vbNewLine)


            xml.WriteStartElement("DataFilters")
            ' Opens the strategy file at sPath as a Jet OLE DB (Access) database to read its
            ' filter tables.
            Using oCon As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
                oCon.Open()

                ' Table names are built from sName inside square brackets, so any "]" is doubled
                ' to keep the name from closing the bracket early; a null name becomes an empty
                ' prefix.
                Dim sTableName As String = If(sName, "").Replace("]", "]]")

                sQuery = "SELECT Count(*) As MyCount FROM [" & sTableName & "_DataFilters]"
                Using oData1 As System.Data.OleDb.OleDbDataReader = oCon.GetDataReader(sQuery)
                    If oData1.Read Then
                        ' The row count is read first so NumDataFilters is written on DataFilters
                        ' before its child elements, which an XmlWriter requires for attributes.
                        nNumDataFilters = oData1("MyCount")
                    End If
                End Using
                xml.WriteAttributeString("NumDataFilters", nNumDataFilters.ToString)

                sQuery = "SELECT * FROM [" & sTableName & "_DataFilters]"
                Using oData1 As System.Data.OleDb.OleDbDataReader = oCon.GetDataReader(sQuery)
                    Do While oData1.Read
                        ' Filter numbers are 1-based in the table, so Number 1 becomes Param_0.
                        j = CInt(oData1("Number")) - 1

                        xml.WriteStartElement("Param_" & j)
                        xml.WriteAttributeString("Measurement", oData1("Measurement"))
                        xml.WriteAttributeString("Symbol", oData1("Symbol"))
                        xml.WriteAttributeString("TimeFrame", CInt(oData1("TimeFrame")).ToString)
                        xml.WriteAttributeString("Dynamic", CBool(oData1("Dynamic")).ToString)
                        xml.WriteAttributeString("Tolerance", CInt(oData1("Tolerance")).ToString)
                        xml.WriteAttributeString("Signal", CInt(oData1("Signal")).ToString)
                        xml.WriteAttributeString("Type", CInt(oData1("Type")).ToString)
                        xml.WriteAttributeString("Req", CBool(oData1("Req")).ToString)
                        xml.WriteEndElement()
                        xml.WriteString(vbNewLine)
                    Loop
                End Using

                sQuery = "SELECT * FROM [" & sTableName & "_FilterParams]"
                Using oData1 As System.Data.OleDb.OleDbDataReader = oCon.GetDataReader(sQuery)
                    Do While oData1.Read
                        ' Unlike the data filters, FilterParams elements keep the table's Number
                        ' unchanged.
                        j = oData1("Number")

                        xml.WriteStartElement("FilterParams_" & j)
                        xml.WriteAttributeString("Parameter", CInt(oData1("Parameter")).ToString)
                        xml.WriteAttributeString("ParameterName", oData1("ParameterName"))
                        xml.WriteAttributeString("Value", CSng(oData1("Value")).ToString)
                        xml.WriteEndElement()
                        xml.WriteString(vbNewLine)
                    Loop
                End Using

                oCon.Close()
            End Using


            xml.WriteEndElement()
            xml.WriteString(vbNewLine)

            xml.WriteEndElement()
            xml.WriteEndDocument()
            ' Closing the writer flushes buffered output into the StringBuilder; reading sb before
            ' this could lose the end of the document.
            xml.Close()
            sRuleXMLConverted = sb.ToString()
        End Using

        Dim ows As New GaltaTo.GaltaToSoapClient("GaltaToSoap")
        ' Profit and EC are converted to Single for the service call; the rule statistics are also
        ' sent as separate fields alongside the XML.
        ows.GASaveHighQualityRuleEx(goGlobals.CustNum, sRuleXMLConverted, sGenesFired, bLong, goProfile.Name, System.IO.Path.GetFileNameWithoutExtension(sPath), sFitnessType, sTimeFrame, nNumDataSamples, nNumSymbols, nNumValidationDataSets, dTrainingPeriodStart, dTrainingPeriodEnd, oRule.Hits, oRule.HitRate, CSng(oRule.Profit), oRule.AvgBarsInTrade, oRule.Uniqueness, CSng(oRule.EC), oRule.NumActiveGenes)

    End Sub
End Class
