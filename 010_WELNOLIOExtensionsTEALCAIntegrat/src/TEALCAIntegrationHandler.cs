/*
 * Exposes one extender to the host's extension loader. Constant strings and enum values describe
 * the collection and where it appears, and the Collection getter builds its list lazily on first
 * access.
 */
using System.Collections.Generic;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.TEALCAIntegration
{
    /// <summary>
    /// Extension collection entry point for WELNOLIO's extension loader.
    /// Registers the integration extender in the flowsheet window.
    /// </summary>
    public class TEALCAIntegrationHandler : IExtenderCollection
    {
        private List<IExtender> _collection;

        /// <summary>
        /// Expression-bodied, so it returns the same constant string on every read.
        /// </summary>
        public string ID => "E1F2A3B4-C5D6-4E7F-8A9B-0C1D2E3F4A5C";

        public string Description => "TEA/LCA Integration Settings and Auto-Run";

        public string DisplayText => "TEA/LCA Integration";

        public ExtenderCategory Category => ExtenderCategory.Edit;

        public ExtenderLevel Level => ExtenderLevel.FlowsheetWindow;

        public List<IExtender> Collection
        {
            get
            {
                // The list is built only on the first read and then cached, so later reads return
                // the same list object and any changes a caller makes to it persist.
                if (_collection == null)
                {
                    _collection = new List<IExtender>
                    {
                        new TEALCAIntegrationExtender()
                    };
                }
                return _collection;
            }
        }
    }
}
