using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Thermodynamics;
using WELNOLIO.Thermodynamics.BaseClasses;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.UnitOperations.ElectrolyteOps;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    /// <summary>
    /// A precipitate definition linking a solid compound name to its solubility product
    /// and ionic species pattern.
    /// </summary>
    public class PrecipitateDefinition
    {
        public string SolidName { get; set; }
        public string Formula { get; set; }
        public double Ksp25 { get; set; }        // Solubility product at 25°C, 1 atm
        public double DeltaH_diss { get; set; }  // Enthalpy of dissolution, J/mol

        /// <summary>
        /// Ionic composition pattern: ion formula(s) with charge, as the compound table writes them, and
        /// stoichiometric coefficient(s). Example: CaCO3 -> { "Ca+2":1, "CO3-2":1 }
        /// </summary>
        public Dictionary<string, int> IonPatterns { get; set; }

        /// <summary>
        /// Same as IonPatterns.
        /// </summary>
        public Dictionary<string, int> Stoichiometry => IonPatterns;

        /// <summary>
        /// Compute Ksp at temperature T using van't Hoff relationship.
        /// </summary>
        public double KspAtT(double T)
        {
            // A non-positive or NaN temperature falls back to 298.15 K, so the method then returns
            // Ksp25 unchanged.
            if (T <= 0 || double.IsNaN(T)) T = 298.15;
            const double R = 8.314462;
            // Van't Hoff shift from 298.15 K, where R is in J/(mol·K). Example for CaCO3 (Ksp25
            // 3.36e-9, DeltaH_diss 12500) at 348.15 K: 1/T - 1/298.15 = -4.817e-4, giving lnK +
            // 0.724 and Ksp ≈ 6.93e-9. A positive DeltaH_diss raises Ksp with temperature and a
            // negative one lowers it. A Ksp25 of zero gives zero, and a negative Ksp25 gives NaN.
            var lnKsp = Math.Log(Ksp25) - DeltaH_diss / R * (1.0 / T - 1.0 / 298.15);
            return Math.Exp(lnKsp);
        }
    }

    /// <summary>
    /// Built-in Ksp database of common inorganic precipitates.
    /// </summary>
    public static class KspDatabase
    {
        /// <summary>
        /// The list and its definitions are mutable and shared by every caller, so edits to an
        /// entry affect all later filters and lookups.
        /// </summary>
        public static readonly List<PrecipitateDefinition> BuiltIn = new List<PrecipitateDefinition>
        {
            new PrecipitateDefinition
            {
                SolidName = "Calcium Carbonate",
                Formula = "CaCO3",
                Ksp25 = 3.36e-9,
                DeltaH_diss = 12500,  // J/mol
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Ca+2", 1 }, { "CO3-2", 1 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Calcium Sulfate (Gypsum)",
                Formula = "CaSO4",
                Ksp25 = 4.93e-5,
                DeltaH_diss = 26300,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Ca+2", 1 }, { "SO4-2", 1 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Calcium Hydroxide",
                Formula = "Ca(OH)2",
                Ksp25 = 4.68e-6,
                DeltaH_diss = -16700,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Ca+2", 1 }, { "OH-", 2 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Magnesium Hydroxide (Brucite)",
                Formula = "Mg(OH)2",
                Ksp25 = 5.61e-12,
                DeltaH_diss = -2700,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Mg+2", 1 }, { "OH-", 2 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Magnesium Carbonate",
                Formula = "MgCO3",
                Ksp25 = 6.82e-6,
                DeltaH_diss = 14200,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Mg+2", 1 }, { "CO3-2", 1 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Barium Sulfate",
                Formula = "BaSO4",
                Ksp25 = 1.08e-10,
                DeltaH_diss = 26000,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Ba+2", 1 }, { "SO4-2", 1 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Ferrous Hydroxide",
                Formula = "Fe(OH)2",
                Ksp25 = 4.87e-17,
                DeltaH_diss = -8000,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Fe+2", 1 }, { "OH-", 2 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Ferric Hydroxide",
                Formula = "Fe(OH)3",
                Ksp25 = 2.79e-39,
                DeltaH_diss = -9200,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Fe+3", 1 }, { "OH-", 3 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Aluminium Hydroxide",
                Formula = "Al(OH)3",
                Ksp25 = 1.9e-33,
                DeltaH_diss = -10500,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Al+3", 1 }, { "OH-", 3 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Lead Sulfate",
                Formula = "PbSO4",
                Ksp25 = 2.53e-8,
                DeltaH_diss = 19000,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Pb+2", 1 }, { "SO4-2", 1 } }
            },
            new PrecipitateDefinition
            {
                SolidName = "Hydroxyapatite",
                Formula = "Ca5(PO4)3(OH)",
                Ksp25 = 2.35e-59,
                DeltaH_diss = 5000,
                IonPatterns = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "Ca+2", 5 }, { "PO4-3", 3 }, { "OH-", 1 } }
            },
        };

        /// <summary>
        /// Filter built-in database to compounds present in the flowsheet (by their formulas).
        /// </summary>
        public static List<PrecipitateDefinition> FilterByCompounds(IList<string> compoundNames)
        {
            var result = new List<PrecipitateDefinition>();

            foreach (var def in BuiltIn)
            {
                bool allIonsPresent = true;
                // A definition is kept only if every ion key is the formula of a compound. An empty
                // compoundNames list therefore yields an empty result.
                foreach (var ionOrCompound in def.IonPatterns)
                {
                    bool found = false;
                    foreach (var cname in compoundNames)
                    {
                        // The formula with its charge names the ion alone ("Ca+2", not "CO3-2").
                        if (cname == ionOrCompound.Key)
                        {
                            found = true;
                            break;
                        }
                    }
                    if (!found) { allIonsPresent = false; break; }
                }

                if (allIonsPresent) result.Add(def);
            }

            return result;
        }

        /// <summary>
        /// Find the index of a compound in the flowsheet compound list by its formula.
        /// </summary>
        public static int FindCompoundIndex(string ionPattern, IList<string> compoundNames)
        {
            for (int i = 0; i < compoundNames.Count; i++)
            {
                if (compoundNames[i] == ionPattern)
                    return i;
            }
            // -1 means no compound has that formula, and callers must check for it before
            // indexing.
            return -1;
        }
    }

    /// <summary>
    /// Configuration for the Precipitation Reactor unit operation.
    /// </summary>
    public class PrecipitationReactorConfig
    {
        public double OutletTemperature { get; set; } = 298.15;  // K
        public bool UseInletTemperature { get; set; } = true;

        public bool UseInletPressure { get; set; } = true;
        public double FixedPressure { get; set; } = 101325.0;     // Pa

        public ActivityCoefficientModel ActivityModel { get; set; } = ActivityCoefficientModel.Davies;

        /// <summary>
        /// Names of solid compounds to check for precipitation.
        /// Must exist in the flowsheet compound list.
        /// </summary>
        public List<string> SolidCompoundNames { get; set; } = new List<string>();

        public int MaxIterations { get; set; } = 100;
        public double Tolerance { get; set; } = 1e-12;

        public List<XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(List<XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }
    }

    /// <summary>
    /// Result container for one possible precipitate.
    /// </summary>
    public class PrecipitateResult
    {
        public string SolidName { get; set; }
        public string Formula { get; set; }
        public double IonProduct { get; set; }       // Q at equilibrium
        public double Ksp { get; set; }              // Ksp at outlet T
        public double SupersaturationRatio { get; set; }  // Q/Ksp
        public double PrecipitatedMoles { get; set; } // mol/s of solid removed from liquid
        public double PrecipitatedMass { get; set; }  // kg/s
        public bool Precipitates { get; set; }
    }

    /// <summary>
    /// Results from a precipitation reactor simulation.
    /// </summary>
    public class PrecipitationReactorResults
    {
        /// <summary>
        /// NaN marks a value that has not been computed. The report prints these fields as NaN,
        /// except pH and ionic strength, which are omitted.
        /// </summary>
        public double OutletLiquidTemperature { get; set; } = double.NaN;
        public double OutletPressure { get; set; } = double.NaN;
        public double OutletLiquidMolarFlow { get; set; } = double.NaN;
        public double OutletSolidMassFlow { get; set; } = double.NaN;  // kg/s total solids
        public double EstimatedPH { get; set; } = double.NaN;
        public double IonicStrength { get; set; } = double.NaN;

        public List<PrecipitateResult> PrecipitateResults { get; set; } = new List<PrecipitateResult>();

        /// <summary>
        /// Generate a human-readable summary report.
        /// </summary>
        public string GenerateReport()
        {
            var sb = new System.Text.StringBuilder();
            sb.AppendLine("=== Precipitation Reactor Results ===");
            sb.AppendLine();
            // Temperature is stored in K and shown in °C.
            sb.AppendLine($"  Outlet T (liquid): {OutletLiquidTemperature - 273.15:F2} °C");
            // Pressure is stored in Pa and shown in bar, so 101325 Pa prints as 1.0133.
            sb.AppendLine($"  Outlet P          : {OutletPressure / 1e5:F4} bar");
            sb.AppendLine($"  Liquid molar flow : {OutletLiquidMolarFlow:G4} mol/s");
            // Flow is stored in kg/s and shown in kg/h, so 0.002 kg/s prints as 7.2.
            sb.AppendLine($"  Solid mass flow   : {OutletSolidMassFlow * 3600:G4} kg/h");
            if (!double.IsNaN(EstimatedPH)) sb.AppendLine($"  Estimated pH      : {EstimatedPH:F2}");
            if (!double.IsNaN(IonicStrength)) sb.AppendLine($"  Ionic strength    : {IonicStrength:G4} mol/L");
            sb.AppendLine();
            sb.AppendLine("  Precipitate Analysis:");
            sb.AppendLine($"  {"Solid",-25} {"Q/Ksp",10} {"Ppt'd mol/s",14} {"Ppt'd kg/h",12}");
            sb.AppendLine("  " + new string('-', 65));

            foreach (var r in PrecipitateResults)
            {
                // Ratios above 1e6 are printed as ">1e6" so the value stays within the
                // 10-character column.
                string ratioStr = r.SupersaturationRatio > 1e6 ? ">1e6" :
                                  r.SupersaturationRatio.ToString("G4");
                // Moles are printed in mol/s as stored, while mass is converted from kg/s to kg/h.
                sb.AppendLine($"  {r.SolidName,-25} {ratioStr,10} {r.PrecipitatedMoles,14:G4} {r.PrecipitatedMass * 3600,12:G4}");
            }

            return sb.ToString();
        }
    }
}
