/*
 * Registers the LCA tools with the host as one extender collection, shown at flowsheet-window
 * level under the utilities category. Its Collection is built on first access, and the same list,
 * holding a single LCAPlantAnalysisExtender, is returned afterwards.
 */
using System.Collections.Generic;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.LifeCycleAssessment
{
    /// <summary>
    /// Extension handler for Life Cycle Assessment.
    /// Implements IExtenderCollection to expose plant-wide and per-unit-op LCA capabilities.
    /// </summary>
    public class LCAHandler : IExtenderCollection
    {
        private List<IExtender> _collection;

        public string ID => "C1D2E3F4-1CA1-4B67-AD89-E0F1A2B3C4D5";

        public string Description => "Life Cycle Assessment tools for WELNOLIO";

        public string DisplayText => "Life Cycle Assessment";

        public ExtenderCategory Category => ExtenderCategory.Utilities;

        public ExtenderLevel Level => ExtenderLevel.FlowsheetWindow;
        
        public List<IExtender> Collection
        {
            get
            {
                // Lazy creation means one extender instance, and so one set of window fields,
                // serves every later caller.
                if (_collection == null)
                {
                    _collection = new List<IExtender>()
                    {
                        new LCAPlantAnalysisExtender()
                    };
                }
                return _collection;
            }
        }
    }
}
