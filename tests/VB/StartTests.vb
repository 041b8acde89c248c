Imports System.IO
Imports Xunit

' The start: finds the plug-ins laid out in the app folder and runs a plottable on a bar file.
Public Class StartTests

    Private Shared mbFound As Boolean

    ' The app folder that the build lays out (out\ beside the solution)
    Friend Shared Function AppFolder() As String
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(sDir, "TradingPlatform.sln"))
            sDir = Path.GetDirectoryName(sDir.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return Path.Combine(sDir, "out")
    End Function

    ' Finds the plug-ins in the app folder, once
    Friend Shared Sub FindPlugins()
        If Not mbFound Then
            Start.modStart.FindPlugins(AppFolder())
            mbFound = True
        End If
    End Sub

    ' Writes the closes as daily bars (High = Close + 1, Low = Close - 1) and runs the class on them
    Friend Shared Function RunOn(ByVal sProgID As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As String()
        Return RunIn(Path.GetTempPath(), sProgID, afClose, asParams)
    End Function

    ' The same with the bar file in the given folder, where other symbols' bar files may lie
    Friend Shared Function RunIn(ByVal sFolder As String, ByVal sProgID As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As String()
        Dim sFile As String = Path.Combine(sFolder, "T" & Guid.NewGuid().ToString("N") & ".csv")
        WriteBars(sFile, afClose)
        Return RunFile(sProgID, sFile, asParams)
    End Function

    ' Runs the class from the start on a bar file, then deletes the file: the lines it prints
    Friend Shared Function RunFile(ByVal sProgID As String, ByVal sFile As String, ByVal ParamArray asParams() As String) As String()
        FindPlugins()
        Dim oOut As New StringWriter
        Start.modStart.Run(sProgID, sFile, asParams, oOut)
        File.Delete(sFile)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Friend Shared Sub WriteBars(ByVal sFile As String, ByVal afClose() As Single)
        Dim oLines As New List(Of String)
        For n As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", #1/1/2024#.AddDays(n), afClose(n), afClose(n) + 1, afClose(n) - 1))
        Next
        File.WriteAllLines(sFile, oLines)
    End Sub

    ' The closes as daily bars in a new bar file in the temp folder
    Friend Shared Function BarFile(ByVal afClose() As Single) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "T" & Guid.NewGuid().ToString("N") & ".csv")
        WriteBars(sFile, afClose)
        Return sFile
    End Function

    ' The closes as daily bars, as the start loads them (the plug-ins found)
    Friend Shared Function LoadBars(ByVal afClose() As Single) As CallaRo.CDP
        FindPlugins()
        Dim sFile As String = BarFile(afClose)
        Dim oDP As CallaRo.CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(sFile)
        Return oDP
    End Function

    <Fact>
    Public Sub UnknownClassAndBadBarLineEndWithAnError()
        Assert.Throws(Of ArgumentException)(Function() RunOn("NSXSuite.NoSuchSystem", New Single() {1, 2, 3}))
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "Bad" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, {"Date,Open,High,Low,Close,Volume", "2024-01-01,1,2,0,1,100", "2024-01-02,1,x,0,1,100"})
        Dim oError As Exception = Assert.Throws(Of FormatException)(Sub() Start.modStart.Run("NSXSuite.CSystemPRCX", sFile, {}, New StringWriter))
        Assert.Contains("line 3", oError.Message)
        ' From the command line: a message and a non-zero exit code
        Assert.Equal(1, Start.modStart.Main({"run", "NSXSuite.CSystemPRCX", sFile}))
    End Sub

End Class
