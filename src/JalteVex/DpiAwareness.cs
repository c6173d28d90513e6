#pragma warning disable 1591

namespace JalteVex
{
    using System;
    using System.Runtime.InteropServices;

    internal static class DpiAwareness
    {
        [DllImport("user32.dll")]
        private static extern bool SetProcessDPIAware();

        /// <summary>
        /// Marks the process DPI aware on Windows; other systems have no user32 and are left as
        /// they are.
        /// </summary>
        public static void EnableDpiAwareness()
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            {
                SetProcessDPIAware();
            }
        }
    }
}
