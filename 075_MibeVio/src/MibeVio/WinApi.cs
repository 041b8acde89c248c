using System;
using System.Runtime.InteropServices;

namespace MibeVio
{
    /// <summary>
    /// The window calls the engine makes (BroadcastMessage posts a message to each client's window).
    /// In no folder; written for this project from its caller.
    /// </summary>
    internal static class WinApi
    {
        [DllImport("user32.dll", EntryPoint = "PostMessageA")]
        public static extern bool PostMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);
    }
}
