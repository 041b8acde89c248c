// Makes the pattern engine's settings database (UserAppPath\Database\PatternSettings.otd) in its
// plainest form, through the settings class that the engine reads it with (098's CIni, table Ini):
// the [Patterns] section with the engine's own defaults. Patterns and sub-patterns take their
// defaults where the file names none. Run from this folder with the start built:
//   csharp -r:../../out/PelviLix.dll -r:../../out/CallaRo.dll -r:../../out/dao.dll -r:System.Drawing.dll PatternSettings.cs
var oIni = new PelviLix.CIni("PatternSettings.otd", "Ini");
oIni.SaveData("Patterns", "AssistantVisibility", 1);   // most recent
oIni.SaveData("Patterns", "PatternVisibility", 1);     // most recent
oIni.SaveData("Patterns", "RightEdge", 5);
oIni.SaveData("Patterns", "PivotTerm", -1);            // none
oIni.SaveData("Patterns", "DisplayForming", false);
oIni.SaveData("Patterns", "AssistantTextColor", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Navy));
oIni.SaveData("Patterns", "FibonacciST", false);
oIni.SaveData("Patterns", "FibonacciMT", false);
oIni.SaveData("Patterns", "FibonacciLT", false);
oIni.SaveData("Patterns", "MaxBars", 250);
oIni.Dispose();
