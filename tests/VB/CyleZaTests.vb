Imports System.IO
Imports Xunit

' 086's data readers, run from the start's data command and its data manager on files that the
' tests write in each reader's format.
Public Class CyleZaTests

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

    ' A CSI folder: its QMASTER (64 bytes a symbol) and F<n>.dta (a 32-byte header, 32 bytes a bar)
    <Fact>
    Public Sub CsiReadsTheMasterAndDailyBars()
        Dim sFolder As String = NewFolder()
        Using oMaster As New BinaryWriter(File.Create(Path.Combine(sFolder, "QMASTER")))
            oMaster.Write(New Byte(3) {}) : oMaster.Write(Text("Test Corp", 20)) : oMaster.Write(Text("D", 1)) : oMaster.Write(Text("", 4))
            oMaster.Write(Text(" 2", 2)) : oMaster.Write(New Byte(4) {}) : oMaster.Write(Text("", 2)) : oMaster.Write(Text("S", 1)) : oMaster.Write(Text("", 1))
            oMaster.Write(New Byte(4) {}) : oMaster.Write(Text("TST", 6)) : oMaster.Write(Text("0", 1)) : oMaster.Write(0S) : oMaster.Write(New Byte(9) {})
        End Using
        Using oData As New BinaryWriter(File.Create(Path.Combine(sFolder, "F0000001.dta")))
            oData.Write(Mbf(3)) : oData.Write(New Byte(19) {}) : oData.Write(Text("0", 1)) : oData.Write(New Byte(6) {})
            ' Tuesday, Saturday (not a trading day: skipped) and Wednesday; prices in cents, the
            ' close of the last bar 65536 + 1000 cents through its extended bits (bits 0-1)
            For Each t As Tuple(Of Date, Integer, Integer) In {Tuple.Create(#1/2/2024#, 2, 0), Tuple.Create(#1/6/2024#, 6, 0), Tuple.Create(#1/3/2024#, 3, 1)}
                oData.Write(MbfDate(t.Item1)) : oData.Write(CByte(t.Item2))
                oData.Write(1000US) : oData.Write(1100US) : oData.Write(900US) : oData.Write(1050US) : oData.Write(0US) : oData.Write(0US)
                oData.Write({&H10, &H27, 1}) : oData.Write({5, 0, 0}) : oData.Write(New Byte(5) {}) : oData.Write({CByte(t.Item3), CByte(0)}) : oData.Write(CByte(0))
            Next
        End Using
        Assert.Equal({"TST Test Corp"}, Data("CyleZa.CLSCSI", sFolder))
        Assert.Equal({"2024-01-02 00:00 10 11 9 10.5 75536 5", "2024-01-03 00:00 10 11 9 665.86 75536 5"}, Data("CyleZa.CLSCSI", sFolder, "TST"))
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

End Class
