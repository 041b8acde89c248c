using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Microsoft.CSharp;
using Xunit;
using ZenbeRia;

namespace CSharpTests
{
    // 097_ZenbeRia, the updater: run as its program (ZenbeRia.exe) in an app folder that the test
    // makes, with BrivaNo.exe and Dlls\PelriTec.dll of version 2.0.0.0 in place (a BrivaNo that
    // writes down its arguments) and a package, given as a file:// address, that writes down its
    // own. Mono names every managed process after its runtime, so the updater sees neither by name
    // and waits for neither: the package changes no file, and the versions checked are the ones
    // in place.
    public class ZenbeRiaTests
    {
        static void Compile(string sFile, string sSource)
        {
            var oParams = new CompilerParameters { OutputAssembly = sFile, GenerateExecutable = sFile.EndsWith(".exe") };
            CompilerResults oResults = new CSharpCodeProvider().CompileAssemblyFromSource(oParams, sSource);
            Assert.False(oResults.Errors.HasErrors, sFile);
        }

        // A program that adds its arguments as a line to sLog
        static string Recorder(string sVersion, string sLog) =>
            "[assembly: System.Reflection.AssemblyFileVersion(\"" + sVersion + "\")] class P { static void Main(string[] a) { " +
            "System.IO.File.AppendAllText(@\"" + sLog + "\", string.Join(\" \", a) + \"\\n\"); } }";

        // Runs the updater with sArgs (the package's address first) in a new app folder; the lines
        // the package and the relaunched BrivaNo wrote
        static (string sPackage, string sBrivaNo) Update(string sArgs)
        {
            string sDir = Path.Combine(Path.GetTempPath(), "ZenbeRia" + Guid.NewGuid().ToString("N"));
            string sApp = Path.Combine(sDir, "app");
            Directory.CreateDirectory(Path.Combine(sApp, "Dlls"));
            string sUpdater = Path.Combine(sApp, "ZenbeRia.exe");
            File.Copy(typeof(CommandLine).Assembly.Location, sUpdater);
            string sPackageLog = Path.Combine(sDir, "package.txt"), sBrivaNoLog = Path.Combine(sDir, "brivano.txt");
            Compile(Path.Combine(sApp, "BrivaNo.exe"), Recorder("2.0.0.0", sBrivaNoLog));
            Compile(Path.Combine(sApp, "Dlls", "PelriTec.dll"), "[assembly: System.Reflection.AssemblyFileVersion(\"2.0.0.0\")] class L { }");
            Compile(Path.Combine(sDir, "Package.exe"), Recorder("1.0.0.0", sPackageLog));
            try
            {
                var oInfo = new ProcessStartInfo(sUpdater, "/URL:" + new Uri(Path.Combine(sDir, "Package.exe")).AbsoluteUri + " " + sArgs) { UseShellExecute = false };
                // The download folder and the log (%APPDATA%\Norverix\AI Engine) in the test's folder
                oInfo.EnvironmentVariables["XDG_CONFIG_HOME"] = sDir;
                oInfo.EnvironmentVariables["APPDATA"] = sDir;
                using (Process oUpdater = Process.Start(oInfo))
                    Assert.True(oUpdater.WaitForExit(120000));
                return (ReadWhenWritten(sPackageLog), ReadWhenWritten(sBrivaNoLog));
            }
            finally
            {
                Directory.Delete(sDir, true);
            }
        }

        // The line a started program writes, once it has (null where none comes in 20 s)
        static string ReadWhenWritten(string sFile)
        {
            for (int n = 0; n < 200; n++, Thread.Sleep(100))
                if (File.Exists(sFile) && File.ReadAllText(sFile).EndsWith("\n"))
                    return File.ReadAllText(sFile).TrimEnd('\n');
            return null;
        }

        [Fact]
        public void UpdateRunsThePackageAndRelaunchesBrivaNoWhenTheNewVersionIsInstalled()
        {
            // Each product a switch of the package's; BrivaNo gets its arguments and /JustUpdated
            var (sPackage, sBrivaNo) = Update("/NewVersion:2.0.0.0 /Restart /Products:AIA,AIB /NorverixArgs:/DontActivate");
            Assert.Equal("/runfromOT /NoStart /AIA /AIB", sPackage);
            Assert.Equal("/DontActivate /FromUpdater /JustUpdated", sBrivaNo);
        }

        [Fact]
        public void AnotherVersionRelaunchesBrivaNoInManualUpdateMode()
        {
            var (sPackage, sBrivaNo) = Update("/NewVersion:2.1.0.0 /Restart");
            Assert.Equal("/runfromOT /NoStart", sPackage);
            Assert.Equal("/FromUpdater /ManualUpdate /NewVersion:2.1.0.0", sBrivaNo);
        }

        [Fact]
        public void SwitchesAreFoundByNameWithTheTextAfterTheirColon()
        {
            CommandLine.Args = new[] { "/url:file:///C:/Installs/Package.exe", "/Restart", "/NewVersionX:1" };
            Assert.True(CommandLine.CommandLineString("/URL", out string sUrl));
            Assert.Equal("file:///C:/Installs/Package.exe", sUrl);
            Assert.True(CommandLine.CommandLineString("/Restart", out string sRestart));
            Assert.Equal("", sRestart);
            // A longer switch that begins with the name is another switch
            Assert.False(CommandLine.CommandLineString("/NewVersion", out string sVersion));
            Assert.Equal("", sVersion);
        }
    }
}
