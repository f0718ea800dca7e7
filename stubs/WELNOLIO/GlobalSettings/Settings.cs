// Stand-in for the host simulator: global settings. OldUI is true: editors open as Windows Forms here.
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

        public enum Platform { Windows, Linux, Mac }

        /// <summary>Mono reports Unix on macOS too; its system folder tells the two apart.</summary>
        public static Platform RunningPlatform() =>
            System.Environment.OSVersion.Platform == System.PlatformID.Win32NT ? Platform.Windows :
            System.IO.Directory.Exists("/System/Library/CoreServices") ? Platform.Mac : Platform.Linux;
    }
}
