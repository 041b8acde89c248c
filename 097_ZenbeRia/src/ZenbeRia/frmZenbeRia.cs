namespace ZenbeRia
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Net;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Windows.Forms;

    public partial class frmZenbeRia : Form
    {
        public frmZenbeRia()
        {
            InitializeComponent();
        }

        private void frmZenbeRia_Load(object sender, EventArgs e)
        {
            lblStatus.Text = "Updating Norverix AI Engine...";

            string str;
            if (CommandLine.CommandLineString("/Force", out str))
            {
                WindowState = FormWindowState.Normal;
                ShowInTaskbar = true;
            }

            BeginInvoke(new Action(UpdateBrivaNo));
        }

        bool m_allowClose = false;

        private void frmZenbeRia_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (m_allowClose == false)
            {
                e.Cancel = true;
                WindowState = FormWindowState.Minimized;
            }
        }

        private void frmZenbeRia_Resize(object sender, EventArgs e)
        {
            // Does user choose Minimize form window?
            if (WindowState == FormWindowState.Minimized)
            {
                // Set NotifyIcon visible true.
                systemTrayIcon.Visible = true;
                // Hide this form.
                Hide();
            }
        }

        private void systemTrayIcon_DoubleClick(object sender, EventArgs e)
        {
            RestoreFromTray();
        }

        public void RestoreFromTray()
        {
            if (InvokeRequired)
            {
                Invoke(new Action(RestoreFromTray));
                return;
            }

            ShowInTaskbar = true;
            Show();
            // Set form window state normal.
            WindowState = FormWindowState.Normal;
            // Hide Tray icon.
            systemTrayIcon.Visible = false;
        }

        void UpdateBrivaNo()
        {
            try
            {
                string str;
                bool forced = CommandLine.CommandLineString("/Force", out str);

                systemTrayIcon.BalloonTipText = "Updating Norverix AI Engine...";
                systemTrayIcon.ShowBalloonTip(100);
                systemTrayIcon.Text = "Updating Norverix AI Engine...";

                // Wait for brivano to close
                Stopwatch sw = Stopwatch.StartNew();
                int timeout = forced ? 5 : 30;
                while (ProcessIsRunning("BrivaNo", string.Empty, false))
                {
                    if (sw.Elapsed.TotalSeconds > timeout)
                    {
                        if (forced)
                        {
                            Log.Write("BrivaNo.exe is running, running the update anyway.");
                            break;
                        }
                        else
                        {
                            Log.Write("BrivaNo.exe is running, SKIPPING THE UPDATE...");
                            systemTrayIcon.BalloonTipText = "Update skipped, Norverix is running.";
                            systemTrayIcon.ShowBalloonTip(100);
                            return;
                        }
                    }

                    Thread.Sleep(10);
                    Application.DoEvents();
                }

                if (!forced)
                {
                    // Proactively check the files we want to write to in the installer to see if there is file lock
                    if (IsFileLocked(Application.StartupPath + @"\BrivaNo.exe"))
                    {
                        Log.Write("BrivaNo.EXE is locked, probably used by another process, SKIPPING THE UPDATE...");
                        systemTrayIcon.BalloonTipText = "Update skipped, Norverix files are locked.";
                        systemTrayIcon.ShowBalloonTip(100);
                        LaunchBrivaNoProcess(true);
                        return;
                    }
                    if (IsFileLocked(Application.StartupPath + @"\Dlls\PelriTec.dll"))
                    {
                        Log.Write("Norverix API dll is locked, probably used by another process, SKIPPING THE UPDATE...");
                        systemTrayIcon.BalloonTipText = "Update skipped, Norverix files are locked.";
                        systemTrayIcon.ShowBalloonTip(100);
                        LaunchBrivaNoProcess(true);
                        return;
                    }
                }

                string updateDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\Norverix\AI Engine";
                updateDir += @"\DownloadedInstalls";
                if (!Directory.Exists(updateDir)) Directory.CreateDirectory(updateDir);

                // Download the AI installer package
                WebClient webClient = new WebClient();
                string url;
                CommandLine.CommandLineString("/URL", out url);
                string destinationFile = updateDir + @"\BrivaNoPackage.exe";

                if (File.Exists(destinationFile)) File.Delete(destinationFile);

                Log.Write("Downloading new install from {0}", url);
                lblStatus.Text = "Downloading the install...";

                Application.DoEvents();

                webClient.DownloadFile(new Uri(url), destinationFile);

                // Run the package install directly (may need elevation... the package will request that from its manifest)
                Process proc = new Process();
                try
                {
                    proc.StartInfo.FileName = updateDir + @"\BrivaNoPackage.exe";
                    proc.StartInfo.Arguments = "/runfromOT /NoStart";
                    string products;
                    if (CommandLine.CommandLineString("/Products", out products))
                    {
                        var arProds = products.Split(',');
                        foreach (var prod in arProds)
                        {
                            proc.StartInfo.Arguments += " /" + prod;
                        }
                    }
                    if (CommandLine.CommandLineString("/Force", out str))
                    {
                        proc.StartInfo.Arguments += " /Silent";
                    }

                    bool processStarted = true;

                    Log.Write("Running the install...");
                    lblStatus.Text = "Running the install...";

                    Application.DoEvents();

                    if (!proc.Start())
                    {
                        // if process start returned an error, check if the install is already running anyway
                        if (ProcessIsRunning("BrivaNoPackage", string.Empty, false))
                        {
                            Log.Write("Process start returned error for the downloaded install, but the install is running.");
                            processStarted = true;
                        }
                        else
                        {
                            Log.Write("Failed to start the downloaded install.");
                            processStarted = false;
                        }
                    }

                    if (processStarted)
                    {
                        sw.Restart();
                        bool timedout = false;

                        lblStatus.Text = "Waiting for the Norverix install to finish...";
                        Application.DoEvents();

                        while(ProcessIsRunning("BrivaNoPackage", string.Empty, false))
                        {
                            if (sw.Elapsed.TotalMinutes > 2)
                            {
                                lblStatus.Text = "Wait for the install to finish timeout.";
                                Log.Write("Install wait to finish timeout, may wait for user interaction as a request to restart the computer.");
                                timedout = true;
                                break;
                            }

                            proc.Refresh();
                            Thread.Sleep(10);
                            Application.DoEvents();
                        }

                        if (!timedout)
                        {
                            lblStatus.Text = "Installation completed.";
                            Application.DoEvents();
                            Log.Write("Installation completed.");
                        }
                        else
                        {
                            lblStatus.Text = "Installation timeout.";
                            Application.DoEvents();
                        }

                        // LAUNCH THE NEW APP
                        if (CommandLine.CommandLineString("/Restart", out str))
                        {
                            bool manualUpdate;
                            Version newVersion;
                            if (CorrectVersionInstalled(out newVersion, out manualUpdate))
                            {
                                Log.Write("Launching the BrivaNo app...");
                                LaunchBrivaNoProcess(manualUpdate);
                                Log.Write("Launch BrivaNo app done.");
                            }
                            else
                            {
                                Log.Write("Re-launching the BrivaNo app SKIPPED, INSTALLER DIDN'T INSTALL THE CORRECT VERSION. Installation corrupted or requiring a restart.");
                            }
                        }
                    }
                }
                finally
                {
                    proc?.Dispose();
                }
            }
            catch (Exception ex)
            {
                Log.Write(ex.ToString());
                string str;

                if (CommandLine.CommandLineString("/Restart", out str))
                {
                    bool manualUpdate;
                    Version newVersion;
                    if (CorrectVersionInstalled(out newVersion, out manualUpdate))
                    {
                        Log.Write("Exception occured but version is correct, launching the BrivaNo app...");
                        LaunchBrivaNoProcess(manualUpdate);
                        Log.Write("Launch BrivaNo app done.");
                    }
                    else
                    {
                        systemTrayIcon.Text = "Errors occured during Norverix AI installation.";
                        systemTrayIcon.BalloonTipText = systemTrayIcon.Text;
                        systemTrayIcon.ShowBalloonTip(100);
                        Log.Write("Exception occured, launching the BrivaNo app in manual update mode...");
                        LaunchBrivaNoProcess(true);
                        Log.Write("Launch BrivaNo app in manual update mode done.");
                    }
                }
            }
            finally
            {
                m_allowClose = true;
                Close();
            }
        }

        private bool CorrectVersionInstalled (out Version newVersion, out bool manualUpdate)
        {
            string versStr = string.Empty;
            CommandLine.CommandLineString("/NewVersion", out versStr);
            manualUpdate = false;

            if (!Version.TryParse(versStr, out newVersion))
            {
                Log.Write("Failed to parse the version passed through command line: {0}", versStr);
                manualUpdate = true;
                return false;
            }

            var version = GetFileVersion(Application.StartupPath + @"\BrivaNo.exe");
            if (version == null)
            {
                manualUpdate = true;
            }
            else
            {
                if (version != newVersion)
                {
                    Log.Write("Currently installed BrivaNo.exe version - {0} - is not the version it is supposed to be after install - {1}. Installation failed or it is corruped.", version.ToString(), newVersion.ToString());
                    manualUpdate = true;
                }
            }

            version = GetFileVersion(Application.StartupPath + @"\Dlls\PelriTec.dll");
            if (version == null)
            {
                manualUpdate = true;
            }
            else
            {
                if (version != newVersion)
                {
                    Log.Write("Currently installed PelriTec.dll version - {0} - is not the version it is supposed to be after install - {1}. Installation failed or it is corruped.", version.ToString(), newVersion.ToString());
                    manualUpdate = true;
                }
            }

            return true;
        }

        private Version GetFileVersion(string file)
        {
            FileVersionInfo versInfo = FileVersionInfo.GetVersionInfo(file);
            Version ver = null;
            if (!Version.TryParse(versInfo.FileVersion, out ver))
            {
                Log.Write("Failed to parse the file version for {0}: version string={1}", file, versInfo.FileVersion);
                return null;
            }

            return ver;
        }

        private void LaunchBrivaNoProcess(bool manualUpdateMode)
        {
            string norverixArgs = string.Empty;
            CommandLine.CommandLineString("/NorverixArgs", out norverixArgs);
            norverixArgs += " /FromUpdater";

            if (manualUpdateMode)
            {
                string versStr = string.Empty;
                CommandLine.CommandLineString("/NewVersion", out versStr);

                norverixArgs += " /ManualUpdate /NewVersion:" + versStr;
            }
            else
            {
                norverixArgs += " /JustUpdated";
            }

            string norverixCommandLine = Application.StartupPath + @"\BrivaNo.exe " + norverixArgs;
            Log.Write("Starting BrivaNo with command line: " + norverixCommandLine);

            Process.Start(Application.StartupPath + @"\BrivaNo.exe", norverixArgs);
        }

        private static bool ProcessIsRunning(string processName, string mainWindowTitle, bool partialTitle)
        {
            Process[] processesByName = processName == string.Empty ? Process.GetProcesses() : Process.GetProcessesByName(processName);
            if (processesByName == null || processesByName.Length == 0)
            {
                return false;
            }

            if (mainWindowTitle.Length == 0)
            {
                return true; //just checking if there was a process with the given name
            }

            foreach (Process who in processesByName)
            {
                if (string.Compare(who.MainWindowTitle, mainWindowTitle, true) == 0 ||
                    (partialTitle && who.MainWindowTitle.ToUpper().StartsWith(mainWindowTitle.ToUpper())))
                {
                    return true;
                }
            }

            return false;
        }

        public bool IsFileLocked(string filePath)
        {
            bool locked = true;
            try
            {
                using (File.Open(filePath, FileMode.Open)) {}
                return false;
            }
            catch (IOException ex)
            {
                int errorCode = Marshal.GetHRForException(ex) & ((1 << 16) - 1);
                locked = errorCode == 32 || errorCode == 33;
            }
            return locked;
        }
    }
}
