using System;
using System.Windows.Forms;

namespace WELNOLIO.UnitOperations.Valves
{
    /// <summary>
    /// Event args raised when valve sizing results are imported into a WELNOLIO valve unit op.
    /// </summary>
    public class ValveImportEventArgs : EventArgs
    {
        /// <summary>
        /// All properties are plain settable values with no checks, so unset strings and entries
        /// remain null for handlers.
        /// </summary>
        public string TagName { get; set; }
        public ValveEntry ValveEntry { get; set; }
        public ValveSizeEntry SelectedSize { get; set; }
        public string SelectedTrimId { get; set; }
        public string SelectedMaterialId { get; set; }
        /// <summary>
        /// Stays 0 if never assigned, and any integer is accepted here.
        /// </summary>
        public int SelectedPressureClass { get; set; }
        public string SelectedEndConnection { get; set; }
        public string SelectedActuator { get; set; }
        public string SelectedFailAction { get; set; }
        public string SelectedPacking { get; set; }
    }
}
