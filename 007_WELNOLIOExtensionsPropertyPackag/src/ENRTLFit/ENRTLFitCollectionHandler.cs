using System.Collections.Generic;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit
{
    /// <summary>
    /// Extension collection handler for the eNRTL parameter fitting tool,
    /// launched from the main window.
    /// </summary>
    public class ENRTLFitCollectionHandler : IExtenderCollection
    {
        /// <summary>
        /// This ID identifies the extension collection. It must stay stable and must not be reused
        /// by another extension.
        /// </summary>
        public string ID => "C3B6E1D3-5F22-4A96-A4BE-2B8B5F4C6F12";  // unique GUID for this extension
        public string Description => "Parameter fitting tool for Electrolyte NRTL";
        public string DisplayText => "eNRTL Parameter Fitter";
        /// <summary>
        /// The category and level determine where the host places the entry in the main window.
        /// </summary>
        public ExtenderCategory Category => ExtenderCategory.Optimization;
        public ExtenderLevel Level => ExtenderLevel.MainWindow;

        // registered entry points
        public List<IExtender> Collection { get; }

        public ENRTLFitCollectionHandler()
        {
            // The collection is built once per handler instance with its single entry point.
            Collection = new List<IExtender>
            {
                new ENRTLFitHandler()
            };
        }
    }
}
