Imports System.IO
Imports Xunit

' 086's data readers, run from the start's data command and its data manager on files that the
' tests write in each reader's format.
Public Class CyleZaTests

    ' The start's plug-ins, and its profile in the app folder (which another test may have moved)
    Public Sub New()
        StartTests.FindPlugins()
        Start.modStart.OpenProfile(StartTests.AppFolder())
    End Sub

    ' The start's data command: the lines it prints
    Private Shared Function Data(ByVal ParamArray asArgs() As String) As String()
        StartTests.FindPlugins()
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"data"}.Concat(asArgs).ToArray(), oOut)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.TrimEnd()).ToArray()
    End Function

    Private Shared Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "CyleZa" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ' A single in Microsoft Binary Format, as MetaStock and CSI files keep their numbers
    Private Shared Function Mbf(ByVal fValue As Single) As Byte()
        If fValue = 0 Then Return New Byte(3) {}
        Dim ab() As Byte = BitConverter.GetBytes(fValue)
        Return {ab(0), ab(1), CByte((ab(3) And &H80) Or (ab(2) And &H7F)), CByte((((ab(3) And &H7F) << 1) Or (ab(2) >> 7)) + 2)}
    End Function

    ' A date as MetaStock and CSI keep it: yymmdd counted from 1900, in MBF
    Private Shared Function MbfDate(ByVal dDate As Date) As Byte()
        Return Mbf(10000 * (dDate.Year - 1900) + 100 * dDate.Month + dDate.Day)
    End Function

    Private Shared Function Text(ByVal sText As String, ByVal nLength As Integer) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(sText.PadRight(nLength).Substring(0, nLength))
    End Function

    ' A time of the bar files (US Eastern, the import's zone without its form) in the machine's time,
    ' as the program reads them
    Private Shared Function Machine(ByVal dDate As Date) As String
        With Start.CBarFileDPMgr.TradePeriodMgr().TimeZoneMgr
            Return .ConvertDate(dDate, CallaRo.enuNSTimeZone.enuUSEastern, .SystemTimeZone, True).ToString("yyyy-MM-dd HH:mm")
        End With
    End Function

    ' Runs a call that opens forms: a form of the handler's is filled in by it, as it opens; any other
    ' form (a message box) is closed, its caption kept in the messages
    Private Shared Sub WithForms(ByVal oCall As Action, ByVal oHandler As Func(Of Form, Boolean), ByVal oMessages As List(Of String))
        Dim oDone As New HashSet(Of Form)
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick,
            Sub()
                For Each oForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not oDone.Contains(f)).ToList()
                    oDone.Add(oForm)
                    If Not oHandler(oForm) Then
                        oMessages.Add(oForm.Text)
                        oForm.Close()
                    End If
                Next
            End Sub
        oTimer.Start()
        Try
            oCall()
        Finally
            oTimer.Dispose()
        End Try
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True)(0), T)
    End Function

    ' The CSV import's advanced settings (the user's OT.otd) set for a call, and put back after it
    Private Shared Sub WithImportSettings(ByVal sSeparator As String, ByVal sDateFormat As String, ByVal oCall As Action)
        StartTests.FindPlugins()
        Dim sIni As String = PelviLix.modAppUtils.UserAppPath & "\OT.otd"
        Using oIni As New PelviLix.CIni(sIni, "Ini")
            oIni.SaveData("FileImportAdvanced", "Separator", sSeparator)
            oIni.SaveData("FileImportAdvanced", "DateFormat", sDateFormat)
            oIni.SaveData("FileImportAdvanced", "AutoDetectDate", sDateFormat = "Windows Format")
        End Using
        Try
            oCall()
        Finally
            Using oIni As New PelviLix.CIni(sIni, "Ini")
                oIni.SaveData("FileImportAdvanced", "Separator", ",")
                oIni.SaveData("FileImportAdvanced", "DateFormat", "Windows Format")
                oIni.SaveData("FileImportAdvanced", "AutoDetectDate", True)
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub RunTakesAMetaStockFolderAsWellAsABarFile()
        ' The bars of a bar file saved in a MetaStock folder give a plottable the same result there
        Dim sFolder As String = NewFolder()
        Dim sBars As String = StartTests.BarFile(New Single() {10, 12, 14, 13})
        Data("CyleZa.CLSMetaStock", sFolder, "TST", "save", sBars)
        Dim asFromFile() As String = StartTests.RunFile("GartaRa.CSimpleMovAvg", sBars, "2")
        Assert.Equal({"PlotPriceIndicator 1", "0 2024-01-01 -3.402823E+38", "1 2024-01-02 11", "2 2024-01-03 13", "3 2024-01-04 13.5"}, asFromFile)
        Dim oOut As New StringWriter
        Start.modStart.Run("GartaRa.CSimpleMovAvg", Path.Combine(sFolder, "TST"), {"2"}, oOut)
        Assert.Equal(String.Join(Environment.NewLine, asFromFile) & Environment.NewLine, oOut.ToString())
        Assert.Throws(Of FileNotFoundException)(Sub() Start.modStart.Run("GartaRa.CSimpleMovAvg", Path.Combine(sFolder, "NONE"), {"2"}, New StringWriter))
        Directory.Delete(sFolder, True)
    End Sub

    ' The import form (show) names the symbol and file and how to read them; its bars are imported
    ' in the form's time zone, and exported to the import folder in the standard format
    <Fact>
    Public Sub ImportFormImportsTheFileItNames()
        Dim sFile As String = Path.Combine(NewFolder(), "IN.csv")
        File.WriteAllLines(sFile, {"Date,Open,High,Low,Close,Volume", "2024-01-03,11,12,10,11.5,200", "2024-01-02,10,11,9,10.5,100"})
        ' Sorted by date; the machine's own zone chosen, so the times stay
        Assert.Equal("2024-01-02 00:00 10 11 9 10.5 100 0" & Environment.NewLine & "2024-01-03 00:00 11 12 10 11.5 200 0" & Environment.NewLine,
                     ImportThroughForm("IMP", Sub(oForm)
                                                  Find(Of TextBox)(oForm, "txtFileName").Text = sFile
                                                  Find(Of CheckBox)(oForm, "chkCombineFiles").Checked = True
                                              End Sub))
        Dim sExport As String = Directory.GetFiles(Path.Combine(PelviLix.modAppUtils.UserAppPath, "ImportData"), "IMP (*).CSV").Single()
        Assert.Equal("DATETIME,OPEN,HIGH,LOW,CLOSE,VOLUME", File.ReadLines(sExport).First())
        File.Delete(sExport)
        Directory.Delete(Path.GetDirectoryName(sFile), True)
    End Sub

    ' The import form's folder import reads each file by its own header, here two files whose text
    ' columns stand elsewhere
    <Fact>
    Public Sub ImportFormImportsEachFileOfAFolderByItsHeader()
        Dim sFolder As String = NewFolder()
        File.WriteAllLines(Path.Combine(sFolder, "A.csv"), {"Date,Open,High,Low,Close,Volume,Name,Sector,Notes", "2024-01-02,10,11,9,10.5,100,Acme,Tech,none"})
        File.WriteAllLines(Path.Combine(sFolder, "B.csv"), {"Name,Sector,Notes,Date,Open,High,Low,Close,Volume", "Acme,Tech,none,2024-01-03,11,12,10,11.5,200"})
        Try
            Assert.Equal("2024-01-02 00:00 10 11 9 10.5 100 0" & Environment.NewLine & "2024-01-03 00:00 11 12 10 11.5 200 0" & Environment.NewLine,
                         ImportThroughForm("DIR", Sub(oForm)
                                                      Find(Of RadioButton)(oForm, "optMultipleFiles").Checked = True
                                                      Find(Of TextBox)(oForm, "txtDirectoryName").Text = sFolder
                                                      Find(Of CheckBox)(oForm, "chkCombineFiles").Checked = False
                                                  End Sub))
        Finally
            Using oIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath & "\OT.otd", "Ini")
                oIni.SaveData("FileImport", "SingleFile", True)
            End Using
        End Try
        Directory.Delete(sFolder, True)
    End Sub

    ' Fills the import form (show) with the symbol, Daily, the machine's own zone and what oFiles
    ' sets, presses OK and gives back what was printed; no message may be shown
    Private Shared Function ImportThroughForm(ByVal sSymbol As String, ByVal oFiles As Action(Of Form)) As String
        Dim asMessages As New List(Of String), oOut As New StringWriter, oConsole As TextWriter = Console.Out
        StartTests.FindPlugins()
        Console.SetOut(oOut)
        Try
            WithForms(Sub() Start.modStart.Show("CyleZa.frmFileImportData"),
                      Function(oForm)
                          If Not TypeOf oForm Is CyleZa.frmFileImportData Then Return False
                          Find(Of TextBox)(oForm, "txtSymbol").Text = sSymbol
                          Find(Of ComboBox)(oForm, "cmbPeriodicity").SelectedItem = "Daily"
                          oFiles(oForm)
                          Dim oZones As ComboBox = Find(Of ComboBox)(oForm, "cmbTimeZone")
                          oZones.SelectedItem = oZones.Items.Cast(Of PelviLix.modAppUtils.ListItem)().First(Function(o) CInt(o.oData) = Start.CBarFileDPMgr.TradePeriodMgr().TimeZoneMgr.SystemTimeZone)
                          oForm.BeginInvoke(New Action(AddressOf Find(Of Button)(oForm, "cmdOk").PerformClick))
                          Return True
                      End Function, asMessages)
        Finally
            Console.SetOut(oConsole)
        End Try
        Assert.Empty(asMessages)
        Return oOut.ToString()
    End Function

    ' The advanced settings (show) are kept for the imports that follow: here a file of | fields,
    ' yyyymmdd dates and no header, read under the default header the settings give
    <Fact>
    Public Sub AdvancedSettingsAreKeptForTheImport()
        Dim sFile As String = Path.Combine(NewFolder(), "ADV.txt")
        File.WriteAllLines(sFile, {"20240102|10|11|9|10.5|100", "20240103|11|12|10|11.5|200"})
        Dim asMessages As New List(Of String)
        StartTests.FindPlugins()
        WithImportSettings(",", "Windows Format",
            Sub()
                WithForms(Sub() Start.modStart.Show("CyleZa.frmFileImportDataAdvanced"),
                          Function(oForm)
                              If Not TypeOf oForm Is CyleZa.frmFileImportDataAdvanced Then Return False
                              Find(Of ComboBox)(oForm, "cmbSeparator").SelectedItem = "|"
                              Find(Of CheckBox)(oForm, "chkAutoDetectDate").Checked = False
                              Find(Of ComboBox)(oForm, "cmbDateFormat").SelectedItem = "YYYYMMDD"
                              Find(Of TextBox)(oForm, "txtFileHeader").Text = "Date|Open|High|Low|Close|Volume"
                              oForm.BeginInvoke(New Action(AddressOf Find(Of Button)(oForm, "cmdOK").PerformClick))
                              Return True
                          End Function, asMessages)
                Dim asBars() As String = Nothing
                WithForms(Sub() asBars = Data("CyleZa.CLSCSV", sFile, "ADV"), Function(oForm) False, asMessages)
                Assert.Empty(asMessages)
                Assert.Equal({Machine(#1/2/2024#) & " 10 11 9 10.5 100 0", Machine(#1/3/2024#) & " 11 12 10 11.5 200 0"}, asBars)
            End Sub)
        Directory.Delete(Path.GetDirectoryName(sFile), True)
    End Sub

    ' run after the advanced settings keep | for the separator: the start checks a bar file, and the
    ' import reads it, by the one separator its lines hold (the settings', else a comma)
    <Fact>
    Public Sub RunReadsCommaAndBarFilesAfterTheSeparatorIsSaved()
        Dim sFolder As String = NewFolder()
        File.WriteAllLines(Path.Combine(sFolder, "C.csv"), {"Date,Open,High,Low,Close,Volume", "2024-01-02,10,11,9,10.5,100", "2024-01-03,11,12,10,11.5,200"})
        File.WriteAllLines(Path.Combine(sFolder, "P.csv"), {"2024-01-02|10|11|9|10.5|100", "2024-01-03|11|12|10|11.5|200"})
        Dim asMessages As New List(Of String), asLast As New List(Of String)
        Dim RunOn = Sub(sFile As String)
                        Dim oOut As New StringWriter
                        Start.modStart.Run("GartaRa.CSimpleMovAvg", Path.Combine(sFolder, sFile), {"2"}, oOut)
                        asLast.Add(oOut.ToString().Trim().Split(ControlChars.Lf).Last().Trim())
                    End Sub
        WithImportSettings("|", "Windows Format", Sub() WithForms(Sub() Array.ForEach({"C.csv", "P.csv", "C.csv"}, RunOn), Function(oForm) False, asMessages))
        Assert.Empty(asMessages)
        Assert.Equal({"1 2024-01-03 11", "1 2024-01-03 11", "1 2024-01-03 11"}, asLast)
        Directory.Delete(sFolder, True)
    End Sub

    ' The date formats of the import's settings: six digits are yymmdd (years under 70 in the 2000s)
    ' or ddmmyy, and a US format is month first; a date that does not fit the format is told of (the
    ' message named) and nothing is imported
    <Theory>
    <InlineData("YYMMDD", "240102", "2024-01-02")>
    <InlineData("YYMMDD", "690102", "2069-01-02")>
    <InlineData("YYMMDD", "700102", "1970-01-02")>
    <InlineData("DDMMYY", "020124", "2024-01-02")>
    <InlineData("YYYYMMDD", "240102", "Format Not Supported")>
    <InlineData("MM/DD/YYYY", "13/02/2024", "Invalid Date Format")>
    Public Sub ImportReadsTheDateFormatOfItsSettings(ByVal sFormat As String, ByVal sDate As String, ByVal sExpected As String)
        Dim sFile As String = Path.Combine(NewFolder(), "D.csv")
        File.WriteAllLines(sFile, {"Date,Open,High,Low,Close,Volume", sDate & ",10,11,9,10.5,100"})
        Dim asMessages As New List(Of String), asBars() As String = Nothing
        WithImportSettings(",", sFormat, Sub() WithForms(Sub() asBars = Data("CyleZa.CLSCSV", sFile, "D"), Function(oForm) False, asMessages))
        If Not IsDate(sExpected) Then
            Assert.Empty(asBars)
            Assert.Equal(sExpected, Assert.Single(asMessages))
        Else
            Assert.Equal({Machine(Date.Parse(sExpected)) & " 10 11 9 10.5 100 0"}, asBars)
        End If
        Directory.Delete(Path.GetDirectoryName(sFile), True)
    End Sub

    ' A row's fields are read in order: a separator inside quotes stays in its field (here a name
    ' column that the import does not keep), and an empty field stays empty, so the fields after it
    ' are read and a missing volume is told of and not taken from the next field
    <Theory>
    <InlineData("2024-01-02,""Acme, Inc"",10,11,9,10.5,100,7", "10 11 9 10.5 100 7")>
    <InlineData("2024-01-02,,10,11,9,10.5,100,7", "10 11 9 10.5 100 7")>
    <InlineData("2024-01-02,Acme,10,11,9,10.5,,7", "")>
    Public Sub ImportReadsQuotedAndEmptyFields(ByVal sRow As String, ByVal sBar As String)
        Dim sFile As String = Path.Combine(NewFolder(), "Q.csv")
        File.WriteAllLines(sFile, {"Date,Name,Open,High,Low,Close,Volume,OpenInt", sRow})
        Dim asMessages As New List(Of String), asBars() As String = Nothing
        WithImportSettings(",", "Windows Format", Sub() WithForms(Sub() asBars = Data("CyleZa.CLSCSV", sFile, "Q"), Function(oForm) False, asMessages))
        If sBar = "" Then
            Assert.Empty(asBars)
            Assert.Equal("Invalid Value", Assert.Single(asMessages))
        Else
            Assert.Empty(asMessages)
            Assert.Equal({Machine(#1/2/2024#) & " " & sBar}, asBars)
        End If
        Directory.Delete(Path.GetDirectoryName(sFile), True)
    End Sub

    ' The program's own symbol database: made from its empty database of the current version where
    ' it is missing, a symbol's bars saved, loaded back and deleted; bars saved from a stored date on
    ' replace the stored ones from there and add the later ones
    <Fact>
    Public Sub DalrizaCreatesItsDatabaseAndSavesLoadsAndDeletes()
        StartTests.FindPlugins()
        Dim sDB As String = Path.Combine(PelviLix.modAppUtils.UserAppPath, "Database", "SymDataEOD.otd")
        File.Delete(sDB)
        Dim sFolder As String = NewFolder()
        File.WriteAllLines(Path.Combine(sFolder, "A.csv"), {"2024-01-03,11,12,10,11.5,200", "2024-01-04,12,13,11,12.5,300"})
        File.WriteAllLines(Path.Combine(sFolder, "B.csv"), {"2024-01-04,12,13.5,11,13,350", "2024-01-05,13,14,12,13.5,400"})
        Try
            Assert.Equal({"2 bars saved"}, Data("CyleZa.CLSDalriza", "", "TST", "save", Path.Combine(sFolder, "A.csv")))
            Assert.True(File.Exists(sDB))
            Assert.Equal({Machine(#1/3/2024#) & " 11 12 10 11.5 200 0", Machine(#1/4/2024#) & " 12 13 11 12.5 300 0"}, Data("CyleZa.CLSDalriza", "", "TST"))
            Assert.Equal({"3 bars saved"}, Data("CyleZa.CLSDalriza", "", "TST", "save", Path.Combine(sFolder, "B.csv")))
            Assert.Equal({Machine(#1/3/2024#) & " 11 12 10 11.5 200 0", Machine(#1/4/2024#) & " 12 13.5 11 13 350 0", Machine(#1/5/2024#) & " 13 14 12 13.5 400 0"}, Data("CyleZa.CLSDalriza", "", "TST"))
            Data("CyleZa.CLSDalriza", "", "TST", "delete")
            Assert.Empty(Data("CyleZa.CLSDalriza", "", "TST"))
        Finally
            Directory.Delete(sFolder, True)
        End Try
    End Sub

    ' A symbol database of an older schema is brought up to the current one: from version 5 its bars
    ' are dropped and the date the data was asked from is added
    <Fact>
    Public Sub DalrizaUpgradesAnOlderDatabase()
        StartTests.FindPlugins()
        Dim sDB As String = Path.Combine(PelviLix.modAppUtils.UserAppPath, "Database", "SymDataEOD.otd")
        File.Delete(sDB)
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sDB, "")
        oDB.Execute("CREATE TABLE SymbolData (Symbol TEXT(50), Country TEXT(10), Exchange TEXT(50), SymbolType LONG, Periodicity LONG, Compression INTEGER, StartDate DATETIME, EndDate DATETIME, DataBlock LONGBINARY, TimeZone LONG, LastUpdated DATETIME, PRIMARY KEY (Symbol, Country, Exchange, SymbolType, Periodicity, Compression))")
        oDB.Execute("CREATE TABLE Version (Number TEXT(20))")
        oDB.Execute("INSERT INTO Version VALUES ('5')")
        oDB.Execute("INSERT INTO SymbolData (Symbol, Country, Exchange, SymbolType, Periodicity, Compression) VALUES ('OLD', 'US', 'BARS', 1, 2, 1)")
        oDB.Close()
        Assert.Empty(Data("CyleZa.CLSDalriza", "", "OLD"))
        oDB = New dao.DBEngine().OpenDatabase(sDB)
        Assert.Equal("2014.9.12", oDB.OpenRecordset("SELECT Number FROM Version").Fields("Number").Value)
        Assert.Equal(0, oDB.TableDefs("SymbolData").RecordCount)
        Assert.Equal("StartDateRequested", oDB.TableDefs("SymbolData").Fields(11).Name)
        oDB.Close()
        File.Delete(sDB)
    End Sub

    <Fact>
    Public Sub MetaStockSavesListsLoadsAndDeletesASymbol()
        Dim sFolder As String = NewFolder()
        Dim sBars As String = Path.Combine(sFolder, "IN.csv")
        File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume", "2024-01-02,10.25,11.5,9.75,11,12000", "2024-01-03,11,12.125,10.5,12,15000", "2024-01-04,12,12.5,11,11.25,9000"})
        Assert.Equal({"3 bars saved"}, Data("CyleZa.CLSMetaStock", sFolder, "IBM", "save", sBars))
        Assert.Equal({"3 bars saved"}, Data("CyleZa.CLSMetaStock", sFolder, "MSFT", "save", sBars))
        ' A new symbol's index dates are the day it was made (the bars do not change them)
        Assert.Equal({String.Format("IBM IBM {0:yyyy-MM-dd} {0:yyyy-MM-dd}", Today), String.Format("MSFT MSFT {0:yyyy-MM-dd} {0:yyyy-MM-dd}", Today)}, Data("CyleZa.CLSMetaStock", sFolder))
        Assert.Equal({"2024-01-02 00:00 10.25 11.5 9.75 11 12000 0", "2024-01-03 00:00 11 12.125 10.5 12 15000 0", "2024-01-04 00:00 12 12.5 11 11.25 9000 0"},
                     Data("CyleZa.CLSMetaStock", sFolder, "IBM"))
        Assert.Equal({"deleted"}, Data("CyleZa.CLSMetaStock", sFolder, "IBM", "delete"))
        Assert.Equal({String.Format("MSFT MSFT {0:yyyy-MM-dd} {0:yyyy-MM-dd}", Today)}, Data("CyleZa.CLSMetaStock", sFolder))
        Assert.False(File.Exists(Path.Combine(sFolder, "F1.dat")))
        Directory.Delete(sFolder, True)
    End Sub

    ' MetaStock's master file names each symbol's data file and its number of fields: 5 (no open, no
    ' open interest), 6 (no open interest) or 7
    <Theory>
    <InlineData(5, "2024-01-02 00:00 10.5 11 9 10.5 1000 0")>
    <InlineData(6, "2024-01-02 00:00 10 11 9 10.5 1000 0")>
    <InlineData(7, "2024-01-02 00:00 10 11 9 10.5 1000 7")>
    Public Sub MetaStockReadsFiveSixAndSevenFieldFiles(ByVal nFields As Integer, ByVal sBar As String)
        Dim sFolder As String = NewFolder()
        Using oMaster As New BinaryWriter(File.Create(Path.Combine(sFolder, "MASTER")))
            oMaster.Write(1S) : oMaster.Write(1S) : oMaster.Write(New Byte(48) {})
            oMaster.Write({1, 0, 0, 0, CByte(nFields), 0, 0}) : oMaster.Write(Text("Test Corp", 16)) : oMaster.Write({0, 0})
            oMaster.Write(MbfDate(#1/2/2024#)) : oMaster.Write(MbfDate(#1/2/2024#)) : oMaster.Write(Text("D", 1)) : oMaster.Write({0, 0})
            oMaster.Write(Text("TST", 14)) : oMaster.Write({0, 0, 0})
        End Using
        Using oData As New BinaryWriter(File.Create(Path.Combine(sFolder, "F1.dat")))
            oData.Write(0S) : oData.Write(2US) : oData.Write(New Byte(4 * nFields - 4 - 1) {})
            oData.Write(MbfDate(#1/2/2024#))
            For Each fValue As Single In {10, 11, 9, 10.5F, 1000, 7}.Skip(If(nFields = 5, 1, 0)).Take(nFields - 1)
                oData.Write(Mbf(fValue))
            Next
        End Using
        Assert.Equal({"TST Test Corp 2024-01-02 2024-01-02"}, Data("CyleZa.CLSMetaStock", sFolder))
        Assert.Equal({sBar}, Data("CyleZa.CLSMetaStock", sFolder, "TST"))
        Directory.Delete(sFolder, True)
    End Sub

    ' A CSI folder: its QMASTER (64 bytes a symbol) and F<n>.dta (a 32-byte header, 32 bytes a bar);
    ' prices in hundredths (factor 2), in tenths with the last digit in eighths (factor -1), or in
    ' units with the last two digits in sixty-fourths (factor -4); without its data file a symbol has no
    ' bars
    <Theory>
    <InlineData(" 2", "10 11 9 10.5", "10 11 9 665.86")>
    <InlineData("-1", "100 110 90 105", "100 110 90 6658.75")>
    <InlineData("-4", "10 11 9 10.78125", "10 11 9 666.3438")>
    Public Sub CsiReadsTheMasterAndDailyBars(ByVal sFactor As String, ByVal sPrices1 As String, ByVal sPrices2 As String)
        Dim sFolder As String = NewFolder()
        Using oMaster As New BinaryWriter(File.Create(Path.Combine(sFolder, "QMASTER")))
            oMaster.Write(New Byte(3) {}) : oMaster.Write(Text("Test Corp", 20)) : oMaster.Write(Text("D", 1)) : oMaster.Write(Text("", 4))
            oMaster.Write(Text(sFactor, 2)) : oMaster.Write(New Byte(4) {}) : oMaster.Write(Text("", 2)) : oMaster.Write(Text("S", 1)) : oMaster.Write(Text("", 1))
            oMaster.Write(New Byte(4) {}) : oMaster.Write(Text("TST", 6)) : oMaster.Write(Text("0", 1)) : oMaster.Write(0S) : oMaster.Write(New Byte(9) {})
        End Using
        Using oData As New BinaryWriter(File.Create(Path.Combine(sFolder, "F0000001.dta")))
            oData.Write(Mbf(3)) : oData.Write(New Byte(19) {}) : oData.Write(Text("0", 1)) : oData.Write(New Byte(6) {})
            ' Tuesday, Saturday (not a trading day: skipped) and Wednesday; prices in the factor's
            ' units, the close of the last bar 65536 + 1050 through its extended bits (bits 0-1)
            For Each t As Tuple(Of Date, Integer, Integer) In {Tuple.Create(#1/2/2024#, 2, 0), Tuple.Create(#1/6/2024#, 6, 0), Tuple.Create(#1/3/2024#, 3, 1)}
                oData.Write(MbfDate(t.Item1)) : oData.Write(CByte(t.Item2))
                oData.Write(1000US) : oData.Write(1100US) : oData.Write(900US) : oData.Write(1050US) : oData.Write(0US) : oData.Write(0US)
                oData.Write({&H10, &H27, 1}) : oData.Write({5, 0, 0}) : oData.Write(New Byte(5) {}) : oData.Write({CByte(t.Item3), CByte(0)}) : oData.Write(CByte(0))
            Next
        End Using
        Assert.Equal({"TST Test Corp"}, Data("CyleZa.CLSCSI", sFolder))
        Assert.Equal({"2024-01-02 00:00 " & sPrices1 & " 75536 5", "2024-01-03 00:00 " & sPrices2 & " 75536 5"}, Data("CyleZa.CLSCSI", sFolder, "TST"))
        File.Delete(Path.Combine(sFolder, "F0000001.dta"))
        Assert.Empty(Data("CyleZa.CLSCSI", sFolder, "TST"))
        Directory.Delete(sFolder, True)
    End Sub

    ' TC2000's objects (the stand-in, registered as the program's installer registers them) serve a
    ' chart list and a symbol's bars, newest first with volumes in hundreds: the reader turns them
    ' oldest first and back to shares
    <Fact>
    Public Sub TC2000ListsAChartListAndLoadsASymbol()
        Dim sFolder As String = Path.Combine(Path.GetDirectoryName(GetType(TC2000Dev.cTC2000).Assembly.Location), "TC2000")
        Directory.CreateDirectory(sFolder)
        File.WriteAllLines(Path.Combine(sFolder, "IBM.csv"), {"2024-01-02,10,11,9,10.5,123456", "2024-01-03,10.5,12,10,11.5,250000"})
        File.WriteAllLines(Path.Combine(sFolder, "Tech.lst"), {"IBM"})
        TC2000Dev.cTC2000.Register(True)
        Try
            Assert.Equal({"Manually created Chart List - Tech"}, Data("CyleZa.CLSTC2000"))
            Assert.Equal({"IBM IBM 2024-01-02 2024-01-03"}, Data("CyleZa.CLSTC2000", "Manually created Chart List - Tech"))
            Assert.Equal({"2024-01-02 00:00 10 11 9 10.5 123500 0", "2024-01-03 00:00 10.5 12 10 11.5 250000 0"}, Data("CyleZa.CLSTC2000", "", "IBM"))
        Finally
            TC2000Dev.cTC2000.Register(False)
            Directory.Delete(sFolder, True)
        End Try
    End Sub

    ' OK on settings that do not hold (the decimal delimiter also the grouping symbol) is told of and
    ' keeps the form open, so the settings can be put right and kept
    <Fact>
    Public Sub AdvancedSettingsStayOpenUntilTheyHold()
        Dim asMessages As New List(Of String), sSeparator As String = Nothing
        StartTests.FindPlugins()
        WithImportSettings(",", "Windows Format",
            Sub()
                WithForms(Sub() Start.modStart.Show("CyleZa.frmFileImportDataAdvanced"),
                          Function(oForm)
                              If Not TypeOf oForm Is CyleZa.frmFileImportDataAdvanced Then Return False
                              Find(Of ComboBox)(oForm, "cmbSeparator").SelectedItem = "|"
                              Find(Of ComboBox)(oForm, "cmbGroupSymbol").SelectedItem = "."
                              ' Put right a while after the refused OK, while the form is still open
                              Dim oLater As New Timer With {.Interval = 300}
                              AddHandler oLater.Tick, Sub()
                                                          oLater.Dispose()
                                                          Find(Of ComboBox)(oForm, "cmbGroupSymbol").SelectedItem = ","
                                                          Find(Of Button)(oForm, "cmdOK").PerformClick()
                                                      End Sub
                              oForm.BeginInvoke(New Action(Sub()
                                                               Find(Of Button)(oForm, "cmdOK").PerformClick()
                                                               oLater.Start()
                                                           End Sub))
                              Return True
                          End Function, asMessages)
                Using oIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath & "\OT.otd", "Ini")
                    sSeparator = oIni.LoadData("FileImportAdvanced", "Separator", "")
                End Using
            End Sub)
        Assert.Equal({"Select different delimiter or grouping symbol"}, asMessages)
        Assert.Equal("|", sSeparator)
    End Sub

    ' Bars saved from a date between two stored ones replace the stored bars from there on
    <Fact>
    Public Sub DalrizaSavesBarsFromADateBetweenStoredOnesInOrder()
        StartTests.FindPlugins()
        Dim sFolder As String = NewFolder()
        File.WriteAllLines(Path.Combine(sFolder, "A.csv"), {"2024-01-02,10,11,9,10.5,100", "2024-01-04,12,13,11,12.5,300"})
        File.WriteAllLines(Path.Combine(sFolder, "B.csv"), {"2024-01-03,11,12,10,11.5,200", "2024-01-05,13,14,12,13.5,400"})
        Try
            Data("CyleZa.CLSDalriza", "", "BTW", "save", Path.Combine(sFolder, "A.csv"))
            Assert.Equal({"3 bars saved"}, Data("CyleZa.CLSDalriza", "", "BTW", "save", Path.Combine(sFolder, "B.csv")))
            Assert.Equal({Machine(#1/2/2024#) & " 10 11 9 10.5 100 0", Machine(#1/3/2024#) & " 11 12 10 11.5 200 0", Machine(#1/5/2024#) & " 13 14 12 13.5 400 0"}, Data("CyleZa.CLSDalriza", "", "BTW"))
        Finally
            Data("CyleZa.CLSDalriza", "", "BTW", "delete")
            Directory.Delete(sFolder, True)
        End Try
    End Sub

    ' A MetaStock data file whose header counts one bar more than the file holds gives the bars it holds
    <Fact>
    Public Sub MetaStockReadsTheBarsAFileHoldsWhenItsHeaderCountsOneMore()
        Dim sFolder As String = NewFolder()
        Dim sBars As String = StartTests.BarFile(New Single() {10, 12, 14})
        Data("CyleZa.CLSMetaStock", sFolder, "TST", "save", sBars)
        Using oData As New FileStream(Path.Combine(sFolder, "F1.dat"), FileMode.Open)
            oData.Position = 2
            oData.Write(BitConverter.GetBytes(5US), 0, 2)
        End Using
        Assert.Equal(3, Data("CyleZa.CLSMetaStock", sFolder, "TST").Length)
        Directory.Delete(sFolder, True)
    End Sub

End Class
