using System;
using System.Collections.Generic;

namespace WELNOLIO.UnitOperations.Refining.ShortcutCDU
{
    /// <summary>
    /// Single cut definition for the Shortcut CDU.
    /// </summary>
    public class CDUCutDefinition
    {
        /// <summary>
        /// Free-text label. The default cuts below rise in UpperTBP from 453.15 K to 673.15 K, and
        /// the last one, Residue, carries 0.0.
        /// </summary>
        public string Name { get; set; } = "Cut";

        /// <summary>Upper boundary of this cut, K.</summary>
        public double UpperTBP { get; set; } = 450.0;

        /// <summary>Outlet temperature of this cut, K.</summary>
        public double OutletTemperature { get; set; } = 0.0;

        /// <summary>Outlet pressure for this sidedraw, Pa(abs).</summary>
        public double OutletPressure { get; set; } = 101325.0;
    }

    /// <summary>
    /// Configuration for the Shortcut CDU.
    /// </summary>
    public class ShortcutCDUConfiguration
    {
        /// <summary>Ordered list of distillation cuts (name + upper TBP).</summary>
        public List<CDUCutDefinition> Cuts { get; set; } = new List<CDUCutDefinition>()
        {
            new CDUCutDefinition() { Name = "Naphtha",   UpperTBP = 453.15, OutletPressure = 101325.0 },
            new CDUCutDefinition() { Name = "Kerosene",  UpperTBP = 533.15, OutletPressure = 101325.0 },
            new CDUCutDefinition() { Name = "Diesel",    UpperTBP = 613.15, OutletPressure = 101325.0 },
            new CDUCutDefinition() { Name = "AGO",       UpperTBP = 673.15, OutletPressure = 101325.0 },
            new CDUCutDefinition() { Name = "Residue",   UpperTBP =   0.0,  OutletPressure = 101325.0 }
        };

        /// <summary>
        /// A temperature width in kelvin. As a difference, the default of 10 K is also 10 °C.
        /// </summary>
        public double OverlapK { get; set; } = 10.0;

        /// <summary>Top pressure, Pa(abs).</summary>
        public double TopPressure { get; set; } = 101325.0;

        /// <summary>Bottom pressure, Pa(abs).</summary>
        public double BottomPressure { get; set; } = 140000.0;
    }
}
