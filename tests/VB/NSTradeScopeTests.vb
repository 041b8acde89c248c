Imports System.IO
Imports CallaRo
Imports PelviLix
Imports Xunit

' 042's TradeScope indicators, run from the start on a trained TradeScope (100's CTradeScope) that the
' test writes: the model "Breakout" (the indicators' default name) with no variables, the outlook's
' range in points binned below -1, from -1 to 1 and above 1, and its samples reaching those bins 10%,
' 50% and 90% of the time.
Public Class NSTradeScopeTests
    Implements IDisposable

    Private ReadOnly msPath As String

    Public Sub New()
        StartTests.FindPlugins()
        ' Where CTradeScope looks (UserAppPath, which other tests may have moved)
        msPath = Path.Combine(modAppUtils.UserAppPath, "TradeScope", "Breakout.otd")
        Directory.CreateDirectory(Path.GetDirectoryName(msPath))
        File.Delete(msPath)
        Call New dao.DBEngine().CreateDatabase(msPath, "").Close()
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & msPath)
            oConn.Open()
            oConn.ExecuteNonQuery("CREATE TABLE [Data] ([Symbol] TEXT(255) NOT NULL, [Date] DATE NOT NULL, [High] FLOAT NOT NULL, [Low] FLOAT NOT NULL)")
            oConn.ExecuteNonQuery("CREATE TABLE [Grid] (ID INT NOT NULL, Symbol TEXT(255) NOT NULL, Bins INT NOT NULL, Bound0 FLOAT NOT NULL, Bound1 FLOAT NOT NULL)")
            oConn.ExecuteNonQuery("INSERT INTO [Grid] VALUES (0, '', 3, -1, 1)")
            oConn.ExecuteNonQuery("CREATE TABLE [Lookup] ([Samples] INT NOT NULL, [Probability1] FLOAT NOT NULL, [Probability2] FLOAT NOT NULL, [Probability3] FLOAT NOT NULL)")
            oConn.ExecuteNonQuery("INSERT INTO [Lookup] VALUES (20, 10, 50, 90)")
        End Using
        Using oIni As New CIni(msPath, "Ini")
            oIni.SaveData("Settings", "PriceUnit", CInt(enuPriceUnit.enuPoints))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(msPath)
    End Sub

    ' The value the nth line drawn (from 1) gives at a bar, in the run's output (each line's name,
    ' then its bars)
    Private Shared Function ValueAt(ByVal asLines() As String, ByVal nLine As Integer, ByVal nRec As Integer) As Single
        Dim nHeader As Integer = asLines.Select(Function(s, n) If(Char.IsDigit(s(0)), -1, n)).Where(Function(n) n >= 0).ElementAt(nLine - 1)
        Dim asLine() As String = asLines.Skip(nHeader + 1).First(Function(s) s.StartsWith(nRec & " ")).Split(" "c)
        Return Single.Parse(asLine(2), Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub ProbabilityReadsTheSegmentsAboveAndBelowTheMiddle()
        ' One segment from the middle bin: the long line the bin above (90), the short line the one below (10)
        Dim asLines() As String = StartTests.RunOn("NSTradeScope.CTradeScopeProbability", {100, 101, 102, 103, 104})
        Assert.Equal(90, ValueAt(asLines, 1, 3))
        Assert.Equal(10, ValueAt(asLines, 2, 3))
    End Sub

    <Fact>
    Public Sub BiasIsTheSellSidesAverageLessTheBuySides()
        ' The close (the anchor) lies in the middle bin, which counts on neither side: 90 - 10
        Dim asLines() As String = StartTests.RunOn("NSTradeScope.CTradeScopeBias", {100, 101, 102, 103, 104})
        Assert.Equal(80, ValueAt(asLines, 1, 3))
    End Sub

End Class
