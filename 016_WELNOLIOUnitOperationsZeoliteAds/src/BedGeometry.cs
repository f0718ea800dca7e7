using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Interfaces;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    /// <summary>Packed-bed geometry and adsorbent material properties.</summary>
    public class BedGeometry : ICustomXMLSerialization
    {
        public double AdsorbentMass    { get; set; } = 1000.0;  // kg
        /// <summary>
        /// The cycle model also multiplies BedVolume by this to get the free gas volume; defaults
        /// give 1.43 × 0.4 ≈ 0.57 m3.
        /// </summary>
        public double VoidFraction     { get; set; } = 0.4;
        /// <summary>
        /// BulkDensity must be positive, or BedVolume is infinite or negative; defaults give
        /// 1000 / 700 ≈ 1.43 m3.
        /// </summary>
        public double BulkDensity      { get; set; } = 700.0;   // kg/m3
        public int    NumberOfBeds     { get; set; } = 2;
        public double VesselDiameter   { get; set; } = 1.0;     // m
        public double BedLength        { get; set; } = 3.0;     // m
        public double ParticleDiameter { get; set; } = 0.002;   // m
        public double ParticleSphericity { get; set; } = 1.0;

        /// <summary>Total bed volume (per bed) computed from mass and bulk density.</summary>
        public double BedVolume => AdsorbentMass / BulkDensity;

        public List<XElement> SaveData() =>
            XMLSerializer.XMLSerializer.Serialize(this);

        public bool LoadData(List<XElement> data) =>
            XMLSerializer.XMLSerializer.Deserialize(this, data);
    }

    /// <summary>Full adsorber unit configuration (preset, model, cycle, geometry).</summary>
    public class AdsorberConfiguration : ICustomXMLSerialization
    {
        public BedGeometry Bed { get; set; } = new BedGeometry();

        /// <summary>
        /// Unset enum properties hold the member with value 0.
        /// </summary>
        public OperationMode OperationMode { get; set; }
        
        public IsothermModel IsothermModel { get; set; }
        
        public ZeolitePreset Preset { get; set; }
        
        public RegenerationMode RegenerationMode { get; set; }

        /// <summary>Use inlet stream temperature for adsorption (vs. fixed value).</summary>
        public bool UseInletTemperature { get; set; } = true;
        public double AdsorptionTemperature { get; set; } = 298.15;  // K
        public double DesorptionPressure     { get; set; } = 20000.0; // Pa
        public double DesorptionTemperature  { get; set; } = 423.15;  // K (higher T)
        public double CycleTime              { get; set; } = 600.0;   // s
        /// <summary>
        /// Multiplies the moles leaving the feed step; 0 sends no raffinate back as purge gas.
        /// </summary>
        public double PurgeFraction          { get; set; } = 0.1;     // fraction of raffinate used as purge
        /// <summary>
        /// Must lie in 0..1. The remainder is split half to feed and a quarter each to blowdown and
        /// purge: 0.1 of 600 s gives 60, 270, 135 and 135 s.
        /// </summary>
        public double PressurisationTimeFraction { get; set; } = 0.1;

        public List<ComponentIsothermData> ComponentData { get; set; } = new List<ComponentIsothermData>();

        /// <summary>Returns isotherm data matching the given component name, or null if not found.</summary>
        public ComponentIsothermData GetComponentData(string name)
        {
            // Linear scan; the first entry with a matching name wins, and callers must handle the
            // null.
            foreach (var d in ComponentData)
                if (d.ComponentName == name) return d;
            return null;
        }

        /// <summary>
        /// Synchronises ComponentData with the provided component list.
        /// Adds entries for new components; keeps existing data unchanged.
        /// </summary>
        public void SyncComponentList(IEnumerable<string> componentNames)
        {
            var existing = new HashSet<string>();
            foreach (var d in ComponentData)
                existing.Add(d.ComponentName);

            // Entries for names absent from componentNames are kept, and new entries are appended
            // in the order given.
            foreach (var name in componentNames)
            {
                if (!existing.Contains(name))
                    ComponentData.Add(new ComponentIsothermData { ComponentName = name });
            }
        }

        public List<XElement> SaveData() =>
            XMLSerializer.XMLSerializer.Serialize(this);

        public bool LoadData(List<XElement> data) =>
            XMLSerializer.XMLSerializer.Deserialize(this, data);
    }
}
