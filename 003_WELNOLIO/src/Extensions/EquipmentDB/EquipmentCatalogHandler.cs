/*
 * Groups the pump, compressor and valve catalog extenders under one Tools entry that the host
 * shows at flowsheet-window level. The list is built once in the constructor and has a private
 * setter, so the same three extender instances, and the windows they keep open, live as long as
 * this handler does; the list order is pump, compressor, valve.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;
using WELNOLIO.UnitOperations.Pumps;
using WELNOLIO.UnitOperations.Compressors;
using WELNOLIO.UnitOperations.Valves;

namespace WELNOLIO.Extensions.EquipmentDB
{
    /// <summary>
    /// WELNOLIO IExtenderCollection handler for equipment catalog extensions.
    /// Registers Pump, Compressor, and Valve catalog managers.
    /// </summary>
    public class EquipmentCatalogHandler : IExtenderCollection
    {
        public string ID { get { return "a1b2c3d4-e5f6-4a7b-8c9d-0e1f2a3b4c5d"; } }

        public string Description { get { return "Equipment Database Catalogs (Pump, Compressor, Valve)"; } }

        public string DisplayText { get { return "Equipment Catalogs"; } }

        public ExtenderCategory Category { get { return ExtenderCategory.Tools; } }

        public ExtenderLevel Level { get { return ExtenderLevel.FlowsheetWindow; } }

        public List<IExtender> Collection { get; private set; }

        public EquipmentCatalogHandler()
        {
            Collection = new List<IExtender>
            {
                new PumpCatalogExtender(),
                new CompressorCatalogExtender(),
                new ValveCatalogExtender()
            };
        }
    }
}
