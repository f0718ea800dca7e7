/*
 * Event data that carries the settings chosen for a compressor import, held as plain settable
 * properties with no checks.
 */
namespace WELNOLIO.UnitOperations.Compressors
{
    public class CompressorImportEventArgs : System.EventArgs
    {
        public string TagName { get; set; }
        public CompressorEntry CompressorEntry { get; set; }
        /// <summary>
        /// Each frame kind has its own property, and the class does not require that any one, or
        /// only one, be set.
        /// </summary>
        public CentrifugalFrame SelectedCentrifugalFrame { get; set; }
        public ReciprocatingFrame SelectedRecipFrame { get; set; }
        public ScrewFrame SelectedScrewFrame { get; set; }
        public string SelectedGasName { get; set; }
        public double DesignSpeedRpm { get; set; }
        public string SelectedCasingMaterial { get; set; }
        public string SelectedSealType { get; set; }
        public string SelectedDriverType { get; set; }
    }
}
