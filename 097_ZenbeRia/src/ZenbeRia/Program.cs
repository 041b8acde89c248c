namespace ZenbeRia
{
    using System;
    using System.Reflection;
    using System.Windows.Forms;

    /// <summary>
    /// The updater's start (it was in no folder; written for this project): hands the command line
    /// to CommandLine and runs the form, which updates as it loads and closes when it is done.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            CommandLine.Args = args;
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            using (frmZenbeRia form = new frmZenbeRia())
            {
                Application.Run(form);
                // Mono's NotifyIcon(IContainer) leaves the icon out of the form's components, so the
                // form's Dispose does not end the tray icon, and its finalizer fails once the display
                // is closed: it is ended here.
                foreach (FieldInfo field in typeof(frmZenbeRia).GetFields(BindingFlags.Instance | BindingFlags.NonPublic))
                    if (field.FieldType == typeof(NotifyIcon)) ((NotifyIcon)field.GetValue(form)).Dispose();
            }
        }
    }
}
