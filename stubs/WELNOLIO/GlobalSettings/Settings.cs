// Stand-in for the host simulator: global settings. OldUI is true: editors open as Windows Forms here.
using System;
using System.IO;
using System.Linq;
using Python.Runtime;

namespace WELNOLIO.GlobalSettings
{
    public static class Settings
    {
        public static bool OldUI = true;
        /// <summary>Screen scale factor (1 = 96 dpi).</summary>
        public static double DpiScale = 1.0;
        /// <summary>Running as a CAPE-OPEN thermo server (never here).</summary>
        public static bool CAPEOPENMode = false;
        public static bool DrawingAntiAlias = true;
        public static bool CallSolverOnEditorPropertyChanged = true;
        /// <summary>A WeifenLuo.WinFormsUI.Docking.DockState, as an int.</summary>
        public static int DefaultEditFormLocation = (int)WeifenLuo.WinFormsUI.Docking.DockState.DockRight;

        public enum AIAssistedConvergenceMode { Disabled, Basic, Advanced }

        public static AIAssistedConvergenceMode AIAssistedConvergenceLevel { get; set; } = AIAssistedConvergenceMode.Disabled;

        /// <summary>The folder of the user's configuration files.</summary>
        public static string GetConfigFileDir() => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "WELNOLIO");

        /// <summary>Starts the embedded Python once: the library given, else PYTHONNET_PYDLL, else the system's
        /// libpython3 (Debian's libpython3.x package). Other threads then take the GIL with Py.GIL().</summary>
        public static void InitializePythonEnvironment(string pythonpath)
        {
            lock (typeof(PythonEngine))
            {
                if (PythonEngine.IsInitialized) return;
                var dll = !string.IsNullOrEmpty(pythonpath) ? pythonpath : Environment.GetEnvironmentVariable("PYTHONNET_PYDLL");
                if (string.IsNullOrEmpty(dll))
                    dll = new[] { "/usr/lib/x86_64-linux-gnu", "/usr/lib/aarch64-linux-gnu", "/usr/lib" }.Where(Directory.Exists)
                        .SelectMany(d => Directory.GetFiles(d, "libpython3.*.so.1.0")).OrderByDescending(f => f).First();
                Runtime.PythonDLL = dll;
                PythonEngine.Initialize();
                PythonEngine.BeginAllowThreads();
            }
        }

        public enum Platform { Windows, Linux, Mac }

        /// <summary>Mono reports Unix on macOS too; its system folder tells the two apart.</summary>
        public static Platform RunningPlatform() =>
            System.Environment.OSVersion.Platform == System.PlatformID.Win32NT ? Platform.Windows :
            System.IO.Directory.Exists("/System/Library/CoreServices") ? Platform.Mac : Platform.Linux;
    }
}
