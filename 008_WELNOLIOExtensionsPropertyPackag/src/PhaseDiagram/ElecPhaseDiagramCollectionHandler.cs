/*
 * Groups the electrolyte phase diagram extender under one entry that reports itself as an analyser
 * for the electrolyte package level. The constructor fills the collection with a single
 * ElecPhaseDiagramHandler, which opens the diagram window.
 */
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram
{
    public class ElecPhaseDiagramCollectionHandler : Interfaces.IExtenderCollection
    {
        public string ID
        {
            get
            {
                // The identifier is a fixed string, so the same value comes back on every call.
                return "42BEF059-D958-475B-9628-99054E53B3A7";
            }
        }
        public string Description
        {
            get
            {
                return "Phase Diagram for Electrolyte Solutions";
            }
        }

        public string DisplayText
        {
            get
            {
                return "Phase Diagram (Electrolytes)";
            }
        }
        public ExtenderCategory Category
        {
            get
            {
                return ExtenderCategory.Analyser;
            }
        }

        public ExtenderLevel Level
        {
            get
            {
                return ExtenderLevel.ElectrolytePackage;
            }
        }

        /// <summary>
        /// Get-only, so it can be assigned only in the constructor; callers can still add or remove
        /// items in the list.
        /// </summary>
        public System.Collections.Generic.List<Interfaces.IExtender> Collection { get; }

        public ElecPhaseDiagramCollectionHandler()
        {

            Collection = new System.Collections.Generic.List<Interfaces.IExtender>
            {
                new ElecPhaseDiagramHandler(),
            };
        }
    }

}
