/*
 * Holds the user-set design inputs for a shell-and-tube exchanger and saves and loads them as XML.
 * Diameters, pitch and clearances are in millimetres, which the Bell-Delaware geometry code
 * divides by 1000, while baffle spacing and tube length are used as metres. Computed properties
 * supply fallbacks for the end baffle spacings and the pitch ratio.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using WELNOLIO.Interfaces;
using XMLSerializer;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// Extended properties for the Advanced Shell & Tube Heat Exchanger based on Serth & Ganapathy.
    /// </summary>
    [Serializable]
    public class STHXPropertiesAdvanced : ICustomXMLSerialization
    {
        // Shell side
        public double Shell_Di = 500.0;
        public int Shell_NumberOfPasses = 1, Shell_NumberOfShellsInSeries = 1;
        public double Shell_Fouling = 0.0002;
        public int Shell_Fluid = 0; // 0 = hot, 1 = cold
        public int Shell_BaffleType = 0; // 0 = single segmental, 1 = double segmental
        public int Shell_BaffleOrientation = 0; // 0 = horizontal, 1 = vertical
        /// <summary>
        /// Percent of shell diameter; the geometry code divides by 100, so 25 gives a cut fraction
        /// of 0.25.
        /// </summary>
        public double Shell_BaffleCut = 25;
        /// <summary>
        /// The end spacings default to 0, which the Effective properties read as "use the central
        /// spacing".
        /// </summary>
        public double Shell_BaffleSpacing = 0.25, Shell_BaffleSpacingIn, Shell_BaffleSpacingOut;
        public int Shell_SealingStrips = 1;
        /// <summary>
        /// Subtracted in millimetres from Shell_Di to get the outer tube limit: 500 - 3.2 gives
        /// 496.8 mm, or 0.4968 m.
        /// </summary>
        public double Shell_BaffleDiametralClearance = 3.2;
        public string Shell_TEMA_Type = "AEL";

        // Tube side
        public double Tube_De = 25.4, Tube_Di = 21.2, Tube_Length = 4.88;
        public double Tube_Fouling = 0.0002;
        public int Tube_NumberPerShell = 100, Tube_PassesPerShell = 2;
        public double Tube_Pitch = 31.75;
        public double Tube_ThermalConductivity = 50.0;
        public double Tube_Roughness = 0.046;
        public double Tube_BaffleClearance = 0.8;
        public TubeLayoutEnum Tube_Layout = TubeLayoutEnum.Triangular30;
        public int Tube_Fluid = 1; // 0 = hot, 1 = cold

        // Nozzle dP
        public double Nozzle_ShellIn_Di = 100.0, Nozzle_ShellOut_Di = 100.0;
        public double Nozzle_TubeIn_Di = 75.0, Nozzle_TubeOut_Di = 75.0;

        // Overall fouling factor added by user (m²·K/W)
        public double OverallFoulingFactor = 0;

        public double EffectiveBaffleSpacingIn => Shell_BaffleSpacingIn > 0 ? Shell_BaffleSpacingIn : Shell_BaffleSpacing;
        public double EffectiveBaffleSpacingOut => Shell_BaffleSpacingOut > 0 ? Shell_BaffleSpacingOut : Shell_BaffleSpacing;
        /// <summary>
        /// With the defaults, 31.75 / 25.4 = 1.25; a non-positive outside diameter also yields
        /// 1.25.
        /// </summary>
        public double TubePitchRatio => Tube_De > 0 ? Tube_Pitch / Tube_De : 1.25;

        public List<XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(List<XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }
}
