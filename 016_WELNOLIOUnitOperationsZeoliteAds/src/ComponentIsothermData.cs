using System.Collections.Generic;
using System.Xml.Linq;
using WELNOLIO.Interfaces;

namespace WELNOLIO.UnitOperations.ZeoliteAdsorber
{
    /// <summary>Isotherm model for a single adsorbable component.</summary>
    public class ComponentIsothermData : ICustomXMLSerialization
    {
        /// <summary>
        /// Lookup in GetComponentData compares this name exactly and case-sensitively, so it must
        /// match the name passed there character for character.
        /// </summary>
        public string ComponentName { get; set; } = "";

        // Langmuir / dual-site parameters
        // Adsorption affinity: b = b0 * exp(ΔH / (R*T))
        public double qSat1 { get; set; } = 5.0;      // mol/kg
        /// <summary>
        /// Per pascal, so b0_1 times a partial pressure in Pa is dimensionless; dH1 is in J/mol to
        /// match R in J/(mol·K).
        /// </summary>
        public double b0_1  { get; set; } = 1e-10;    // 1/Pa
        public double dH1   { get; set; } = 20000.0;  // J/mol

        // Second site (used for Dual-Site Langmuir)
        public double qSat2 { get; set; } = 2.0;
        public double b0_2  { get; set; } = 1e-12;
        public double dH2   { get; set; } = 35000.0;

        // Freundlich parameters
        public double KF { get; set; } = 0.001;   // mol/kg/Pa^(1/nF)
        public double nF { get; set; } = 2.0;

        /// <summary>
        /// Every member is a double or an immutable string, so this shallow copy shares nothing
        /// mutable with the source.
        /// </summary>
        public ComponentIsothermData Clone() => (ComponentIsothermData)this.MemberwiseClone();

        public List<XElement> SaveData() =>
            XMLSerializer.XMLSerializer.Serialize(this);

        public bool LoadData(List<XElement> data) =>
            XMLSerializer.XMLSerializer.Deserialize(this, data);
    }
}
