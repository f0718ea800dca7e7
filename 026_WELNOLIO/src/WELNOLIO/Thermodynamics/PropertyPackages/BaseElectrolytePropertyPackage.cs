/*
 * Answers property requests for the phases of a material stream with electrolytes in it, runs the
 * electrolyte flash, and writes every result back into the stream. The property methods first map
 * each Phase to a fixed stream index: 0 mixture, 1 liquid, 2 vapor, 3 to 5 liquids 1 to 3, 6
 * aqueous and 7 solid. They then combine ideal-gas routines, the electrolyte model m_elec and the
 * AUX_ correlations. DW_CalcEquilibrium clears all non-mixture phases and calls the flash returned
 * by FlashBase. It then checks the element balance, normalises the phase amounts, sets
 * compositions, and stores mixture enthalpy and entropy weighted by mass fraction. pH, ionic
 * strength and activity coefficients come from LastEquilibriumResult when it holds a converged
 * result, and are otherwise computed from the composition.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;

using WELNOLIO.GlobalSettings;
using WELNOLIO.Thermodynamics;

using SpeciesPhase = EquilibriumSolver.Phase;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Equilibrium;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Viscosity;

using WELNOLIO.ExtensionMethods;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    /// <summary>
    /// Base class for electrolyte property packages.
    /// Provides thermodynamic property dispatch, physical-property calculations and flash
    /// management, and delegates the chemistry to
    /// <see cref="CalculateChemicalEquilibria(double, double)"/>, which every concrete package
    /// must implement.
    /// </summary>
    public abstract class BaseElectrolytePropertyPackage : ElectrolyteBasePropertyPackage
    {
        /// <summary>
        /// Result of the last chemical equilibrium calculation, used for pH, ionic strength
        /// and activity coefficients.
        /// </summary>
        internal EquilibriumSolver.EquilibriumResult LastEquilibriumResult { get; set; }

        public bool SuppressPrecipitation { get; set; }

        /// <summary>
        /// Always reports false for every package derived from this class.
        /// </summary>
        public override bool MobileCompatible => false;

        /// <summary>
        /// Calculates the chemical equilibrium at (T, P).
        /// </summary>
        /// <param name="T">Temperature [K].</param>
        /// <param name="P">Pressure [Pa].</param>
        public abstract EquilibriumSolver.EquilibriumResult CalculateChemicalEquilibria(double T, double P);

        /// <summary>
        /// Calculates the chemical equilibrium at (T, P) for the given composition.
        /// </summary>
        public abstract EquilibriumSolver.EquilibriumResult CalculateChemicalEquilibria(double T, double P, double[] x);

        /// <summary>
        /// Normalize an ion formula for canonical comparison, so that equivalent charge
        /// notations compare equal — "NH3(+1)" → "NH3+".
        /// </summary>
        protected internal static string NormalizeIonFormula(string formula)
        {
            // A null input comes back as an empty string and an empty input comes back unchanged,
            // so callers never receive null.
            if (string.IsNullOrEmpty(formula)) return formula ?? "";

            // Split the formula into the nuclide part and its charge annotation.
            var chargeMatch = System.Text.RegularExpressions.Regex.Match(
                formula, @"^(.+?)[\(\s]*([+-]?)(\d*)([+-]?)[\)\s]*$");
            // Group 1 is lazy and may absorb the whole text, so any non-empty string matches; this
            // return only guards the regex API. For "NH3(+1)" group 1 settles on "NH3", the "(" is
            // skipped, sign1 is "+", the magnitude is "1" and the ")" is consumed.
            if (!chargeMatch.Success) return formula;

            var nuclide = chargeMatch.Groups[1].Value;
            var sign1 = chargeMatch.Groups[2].Value;       // prefix sign
            var magnitude = chargeMatch.Groups[3].Value;   // explicit magnitude
            var sign2 = chargeMatch.Groups[4].Value;       // suffix sign

            // Combine: prefix sign overrides suffix, empty means neutral
            var finalSign = !string.IsNullOrEmpty(sign1) ? sign1 : (!string.IsNullOrEmpty(sign2) ? sign2 : "");
            // Species with no sign in either position are returned exactly as given, including any
            // parentheses or spaces, so "H2O" stays "H2O".
            if (string.IsNullOrEmpty(finalSign)) return formula; // neutral

            // Charge magnitude: explicit number or 1 (absent = 1)
            if (string.IsNullOrEmpty(magnitude) || magnitude == "1")
                return nuclide + finalSign;
            // The magnitude always goes before the sign. "Fe+3" and "Fe3+" therefore both become
            // "Fe3+", and a charge of 1 collapses to the bare sign, so "NH4(+1)" and "NH4+1" both
            // become "NH4+".
            return nuclide + magnitude + finalSign;
        }

        /// <summary>
        /// Compare ion formulas with normalization — "NH3(+1)" == "NH3+".
        /// </summary>
        protected internal static bool FormulaEquals(string a, string b)
        {
            // Identical spellings (ignoring case) return at once without running the regex in
            // NormalizeIonFormula.
            if (string.Equals(a, b, StringComparison.OrdinalIgnoreCase)) return true;
            // Both sides go through the same normalisation. A null and an empty string both
            // normalise to "", so they compare equal here.
            return string.Equals(NormalizeIonFormula(a), NormalizeIonFormula(b),
                StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Compare two compound names: exact (case-insensitive) match first, then
        /// the names with parentheses removed.
        /// </summary>
        protected internal static bool NameEquals(string a, string b)
        {
            // Unlike FormulaEquals, a null or empty name is never equal to anything, not even to
            // another empty name.
            if (string.IsNullOrEmpty(a) || string.IsNullOrEmpty(b)) return false;
            if (string.Equals(a, b, StringComparison.OrdinalIgnoreCase)) return true;
            // Compare with parentheses removed — "CO2(aq)" == "CO2aq".
            var normA = NormalizeName(a);
            var normB = NormalizeName(b);
            // Only parentheses are removed and outer whitespace trimmed. "CO2(aq)" therefore
            // matches "co2aq", but "CO2 aq" keeps its inner space and does not match.
            return string.Equals(normA, normB, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Returns the name with every "(" and ")" removed, trimmed, in invariant lower case; the
        /// input must not be null, which NameEquals checks first.
        /// </summary>
        private static string NormalizeName(string name)
        {
            // Remove parentheses, trim and lower-case.
            return name.Replace("(", "").Replace(")", "").Trim().ToLowerInvariant();
        }

        public BaseElectrolytePropertyPackage(bool comode)
            : base(comode)
        {
        }

        public BaseElectrolytePropertyPackage()
            : base()
        {
        }

        PROPS m_props = new PROPS();
        /// <summary>
        /// Ideal-model helper shared by the vapor Cp/Cv calls and the H_RA_MIX/S_RA_MIX mixing
        /// routines in the property methods below.
        /// </summary>
        Ideal m_id = new Ideal();

        /// <summary>
        /// Computes one named property for one phase and stores it in that phase of
        /// CurrentMaterialStream. Temperature and pressure are always read from the mixture phase.
        /// The property name is matched in lower case, and unknown names throw
        /// CapeThrmPropertyNotAvailableException.
        /// </summary>
        public override void DW_CalcProp(string property, Phase phase)
        {
            double val = 0.0;

            double T, P;
            var result = new object();

            int state = -1;

            string st = "";

            T = this.CurrentMaterialStream.Phases[0].Properties.temperature.GetValueOrDefault();
            P = this.CurrentMaterialStream.Phases[0].Properties.pressure.GetValueOrDefault();

            // The one-letter state code is passed to the Ideal routines and chooses between the
            // liquid and non-liquid correlations below. Mixture and Aqueous leave it empty, so
            // density, viscosity and conductivity for them take the non-liquid branches.
            switch (phase)
            {
                case Phase.Vapor:
                    st = "V";
                    break;
                case Phase.Liquid:
                case Phase.Liquid1:
                case Phase.Liquid2:
                case Phase.Liquid3:
                    st = "L";
                    break;
                case Phase.Solid:
                    st = "S";
                    break;
            }

            // Maps the phase to its stream index; DW_CalcPhaseProps uses the same mapping.
            switch (phase)
            {
                case Phase.Mixture:
                    state = 0;
                    break;
                case Phase.Vapor:
                    state = 2;
                    break;
                case Phase.Liquid1:
                    state = 3;
                    break;
                case Phase.Liquid2:
                    state = 4;
                    break;
                case Phase.Liquid3:
                    state = 5;
                    break;
                case Phase.Liquid:
                    state = 1;
                    break;
                case Phase.Aqueous:
                    state = 6;
                    break;
                case Phase.Solid:
                    state = 7;
                    break;
            }

            // The molecular weight is stored before the switch because the enthalpy and entropy
            // branches multiply by it to turn mass-based values into molar ones.
            CurrentMaterialStream.Phases[state].Properties.molecularWeight = AUX_MMM(phase);

            switch (property.ToLower())
            {
                case "isothermalcompressibility":
                case "bulkmodulus":
                case "gibbsenergy":
                case "joulethomsoncoefficient":
                case "speedofsound":
                case "internalenergy":
                case "helmholtzenergy":
                    // These properties are computed together by CalcAdditionalPhaseProps for the
                    // phase index, whichever of the names was asked for.
                    CalcAdditionalPhaseProperties(state);
                    break;
                case "compressibilityfactor":
                    // In this dispatch the compressibility factor is written as zero for every
                    // phase; DW_CalcPhaseProps sets its own values.
                    val = 0.0;
                    CurrentMaterialStream.Phases[state].Properties.compressibilityFactor = val;
                    break;
                case "heatcapacity":
                case "heatcapacitycp":
                    // Constant properties are gathered in the mixture phase's compound order, the
                    // same iteration used for the other per-compound vectors passed to m_elec.
                    var cprops = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        cprops.Add(bc.ConstantProperties);
                    }
                    if (phase == Phase.Solid)
                    {
                        val = AUX_SOLIDCP((Array)this.RET_VMAS(phase), cprops, T);
                        CurrentMaterialStream.Phases[state].Properties.heatCapacityCp = val;
                    }
                    else if (phase == Phase.Vapor)
                    {
                        // CpCv returns an indexed result in which entry 1 is read as Cp and entry
                        // 2 as Cv, here and in DW_CalcPhaseProps.
                        result = m_id.CpCv(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VMAS(phase), RET_VTC(), RET_VPC(), RET_VCP(T), RET_VMM(), RET_VW(), RET_VZRa());
                        CurrentMaterialStream.Phases[state].Properties.heatCapacityCp = ((dynamic)result)[1];
                    }
                    else
                    {
                        // Liquids and the mixture and aqueous phases take their Cp from the
                        // electrolyte model at T and the phase mole fractions.
                        CurrentMaterialStream.Phases[state].Properties.heatCapacityCp = m_elec.HeatCapacityCp(T, RET_VMOL(phase), cprops);
                    }
                    break;
                case "heatcapacitycv":
                    var cprops2 = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        cprops2.Add(bc.ConstantProperties);
                    }
                    if (phase == Phase.Solid)
                    {
                        val = AUX_SOLIDCP((Array)this.RET_VMAS(phase), cprops2, T);
                        CurrentMaterialStream.Phases[state].Properties.heatCapacityCv = val;
                    }
                    else
                    {
                        result = m_id.CpCv(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VMAS(phase), RET_VTC(), RET_VPC(), RET_VCP(T), RET_VMM(), RET_VW(), RET_VZRa());
                        // For every phase other than vapor, Cv is set equal to the electrolyte Cp.
                        // CpCv is still evaluated, but only its Cv entry is used, and only for
                        // vapor.
                        CurrentMaterialStream.Phases[state].Properties.heatCapacityCv = phase == Phase.Vapor ? (double)((dynamic)result)[2] : m_elec.HeatCapacityCp(T, RET_VMOL(phase), cprops2);
                    }
                    break;
                case "enthalpy":
                case "enthalpynf":
                    var cprops3 = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        cprops3.Add(bc.ConstantProperties);
                    }
                    if (phase == Phase.Solid)
                    {
                        // Solid enthalpy comes from the electrolyte solid correlation. The mass
                        // value is stored first and then multiplied by the molecular weight set
                        // above to give the molar value.
                        val = m_elec.SolidEnthalpy(T, RET_VMOL(phase), cprops3);
                        CurrentMaterialStream.Phases[state].Properties.enthalpy = val;
                        val *= CurrentMaterialStream.Phases[state].Properties.molecularWeight.GetValueOrDefault();
                        CurrentMaterialStream.Phases[state].Properties.molar_enthalpy = val;
                    }
                    else if (phase == Phase.Vapor)
                    {
                        val = m_elec.LiquidEnthalpy(T, RET_VMOL(phase), cprops3, RET_UnitaryVector(), RET_UnitaryVector());
                        // Vapor enthalpy is the electrolyte liquid enthalpy plus the mass-weighted
                        // heat of vaporisation at T from RET_HVAPM.
                        val += RET_HVAPM((Array)this.RET_VMAS(phase), T);
                        CurrentMaterialStream.Phases[state].Properties.enthalpy = val;
                        val *= CurrentMaterialStream.Phases[state].Properties.molecularWeight.GetValueOrDefault();
                        CurrentMaterialStream.Phases[state].Properties.molar_enthalpy = val;
                    }
                    else
                    {
                        // For liquid-type phases only the mass enthalpy is written; molar_enthalpy
                        // is not touched in this branch.
                        val = m_elec.LiquidEnthalpy(T, RET_VMOL(phase), cprops3, RET_UnitaryVector(), RET_UnitaryVector());
                        CurrentMaterialStream.Phases[state].Properties.enthalpy = val;
                    }
                    break;
                case "entropy":
                case "entropynf":
                    var cprops4 = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        cprops4.Add(bc.ConstantProperties);
                    }
                    if (phase == Phase.Solid)
                    {
                        // Solid entropy is stored as zero in both mass and molar form.
                        val = 0.0;
                        CurrentMaterialStream.Phases[state].Properties.entropy = val;
                        val *= CurrentMaterialStream.Phases[state].Properties.molecularWeight.GetValueOrDefault();
                        CurrentMaterialStream.Phases[state].Properties.molar_entropy = val;
                    }
                    else if (phase == Phase.Vapor)
                    {
                        // Vapor entropy uses the ideal mixing routine, with the ideal-gas entropy
                        // referenced to 298.15 K as its base value.
                        val = m_id.S_RA_MIX(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VTC(), RET_VPC(), RET_VW(), RET_VMM(), RET_Sid(298.15, T, P, phase), RET_VHVAP(T));
                        CurrentMaterialStream.Phases[state].Properties.entropy = val;
                        val *= CurrentMaterialStream.Phases[state].Properties.molecularWeight.GetValueOrDefault();
                        CurrentMaterialStream.Phases[state].Properties.molar_entropy = val;
                    }
                    else
                    {
                        // For liquid-type phases only the molar entropy is written, as zero; the
                        // mass entropy keeps whatever value it had.
                        CurrentMaterialStream.Phases[state].Properties.molar_entropy = 0.0;
                    }

                    break;
                case "excessenthalpy":
                    // The excess enthalpy is the H_RA_MIX result with a zero reference enthalpy,
                    // so only the mixing contribution remains; excess entropy below follows the
                    // same rule.
                    val = m_id.H_RA_MIX(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VTC(), RET_VPC(), RET_VW(), RET_VMM(), 0.0, RET_VHVAP(T));
                    CurrentMaterialStream.Phases[state].Properties.excessEnthalpy = val;
                    break;
                case "excessentropy":
                    val = m_id.S_RA_MIX(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VTC(), RET_VPC(), RET_VW(), RET_VMM(), 0.0, RET_VHVAP(T));
                    CurrentMaterialStream.Phases[state].Properties.excessEntropy = val;
                    break;
                case "enthalpyf":
                    // The formation enthalpy adds the mixture's 25 °C formation enthalpy
                    // (AUX_HFm25) to the ideal enthalpy change from 298.15 K to T. The molar value
                    // is that sum times the molecular weight.
                    double dH = AUX_HFm25(phase);
                    val = m_id.H_RA_MIX(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VTC(), RET_VPC(), RET_VW(), RET_VMM(), RET_Hid(298.15, T, phase), RET_VHVAP(T));
                    CurrentMaterialStream.Phases[state].Properties.enthalpyF = val + dH;
                    val = (val + dH) * CurrentMaterialStream.Phases[state].Properties.molecularWeight.GetValueOrDefault();
                    CurrentMaterialStream.Phases[state].Properties.molar_enthalpyF = val;
                    break;
                case "entropyf":
                    // Same construction as the enthalpy of formation, using AUX_SFm25 and the
                    // ideal entropy referenced to 298.15 K.
                    double dS = AUX_SFm25(phase);
                    val = m_id.S_RA_MIX(st, T, P, RET_VMOL(phase), RET_VKij(), RET_VTC(), RET_VPC(), RET_VW(), RET_VMM(), RET_Sid(298.15, T, P, phase), RET_VHVAP(T));
                    CurrentMaterialStream.Phases[state].Properties.entropyF = val + dS;
                    val = (val + dS) * CurrentMaterialStream.Phases[state].Properties.molecularWeight.GetValueOrDefault();
                    CurrentMaterialStream.Phases[state].Properties.molar_entropyF = val;
                    break;
                case "viscosity":
                    // Liquid viscosity is the base mixture correlation scaled by the Jones–Dole
                    // factor for the phase's compounds at T. For example, a base value of 1.0e-3
                    // with a factor of 1.05 gives 1.05e-3.
                    if (st == "L")
                    {
                        val = AUX_LIQVISCm(T, P, state);

                        var vfactor = JonesDoleViscosity.GetCorrectionFactor(CurrentMaterialStream.Phases[state].Compounds.Values, T);
                        
                        val = val * vfactor;
                    }
                    else
                    {
                        // Non-liquid phases use the vapor correlation with the phase density
                        // already stored, so the density must be computed first; an unset density
                        // is read as 0.
                        val = AUX_VAPVISCm(T, CurrentMaterialStream.Phases[state].Properties.density.GetValueOrDefault(), AUX_MMM(phase));
                    }
                    CurrentMaterialStream.Phases[state].Properties.viscosity = val;
                    break;
                case "thermalconductivity":
                    if (st == "L")
                    {
                        // Liquid conductivity is the base correlation at the phase index, scaled
                        // by the Riedel electrolyte factor at T.
                        val = AUX_CONDTL(T, state);
                        var tcfactor = RiedelThermalConductivity.GetCorrectionFactor(CurrentMaterialStream.Phases[state].Compounds.Values, T);
                        val = val * tcfactor;
                    }
                    else
                    {
                        val = AUX_CONDTG(T, P);
                    }
                    CurrentMaterialStream.Phases[state].Properties.thermalConductivity = val;
                    break;
                case "fugacity":
                case "activity":
                case "fugacitycoefficient":
                case "activitycoefficient":
                case "logfugacitycoefficient":
                    // All five fugacity and activity names resolve to one call, which fills the
                    // per-compound coefficients of that phase.
                    DW_CalcCompFugCoeff(phase);
                    break;
                case "density":
                case "volume":
                    if (st == "L")
                    {
                        // Liquid density uses the phase index so that the correlation reads that
                        // phase's own composition; the other phases get the vapor density at T and
                        // P.
                        val = AUX_LIQDENS(T, P, 0.0, state);
                    }
                    else
                    {
                        val = AUX_VAPDENS(T, P);
                    }
                    CurrentMaterialStream.Phases[state].Properties.density = val;
                    break;
                case "surfacetension":
                    val = AUX_SURFTM(T);
                    // Surface tension is always stored on the mixture phase, whichever phase was
                    // requested.
                    CurrentMaterialStream.Phases[0].Properties.surfaceTension = val;
                    break;
                case "osmoticcoefficient":
                    var constprops = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        constprops.Add(bc.ConstantProperties);
                    }
                    // The osmotic coefficient comes from the electrolyte model, with a unit vector
                    // passed as the activity input.
                    val = m_elec.OsmoticCoeff(RET_VMOL(phase), RET_UnitaryVector(), constprops);
                    CurrentMaterialStream.Phases[state].Properties.osmoticCoefficient = val;
                    break;
                case "freezingpoint":
                    var constprops2 = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        constprops2.Add(bc.ConstantProperties);
                    }
                    // FreezingPointDepression returns an array whose entry 0 is stored as the
                    // freezing point and entry 1 as the depression; each case recomputes the whole
                    // array.
                    val = m_elec.FreezingPointDepression(RET_VMOL(phase), RET_UnitaryVector(), constprops2)[0];
                    CurrentMaterialStream.Phases[state].Properties.freezingPoint = val;
                    break;
                case "freezingpointdepression":
                    var constprops3 = new List<ICompoundConstantProperties>();
                    foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                    {
                        constprops3.Add(bc.ConstantProperties);
                    }
                    val = m_elec.FreezingPointDepression(RET_VMOL(phase), RET_UnitaryVector(), constprops3)[1];
                    CurrentMaterialStream.Phases[state].Properties.freezingPointDepression = val;
                    break;
                case "ph":
                    // Read pH from cached equilibrium result.
                    var phEquilibrium = LastEquilibriumResult;
                    // The cached pH is used only when the last equilibrium converged and its pH is
                    // finite. A NaN or infinite value falls through to the composition-based
                    // estimate.
                    if (phEquilibrium != null && phEquilibrium.Converged && !double.IsNaN(phEquilibrium.pH) && !double.IsInfinity(phEquilibrium.pH))
                    {
                        CurrentMaterialStream.Phases[state].Properties.pH = phEquilibrium.pH;
                    }
                    else
                    {
                        // Fallback: calculate pH from the phase composition
                        var constprops4 = new List<ICompoundConstantProperties>();
                        foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
                        {
                            constprops4.Add(bc.ConstantProperties);
                        }
                        // Fallback pH from the electrolyte model, using the phase mole fractions
                        // at T.
                        val = m_elec.pH(RET_VMOL(phase), T, RET_UnitaryVector(), constprops4);
                        CurrentMaterialStream.Phases[state].Properties.pH = val;
                    }
                    break;
                case "ionicstrength":
                    // Read ionic strength from cached equilibrium result
                    var isEquilibrium = LastEquilibriumResult;
                    // Unlike pH, the cached ionic strength is not checked for NaN or infinity;
                    // convergence alone decides.
                    if (isEquilibrium != null && isEquilibrium.Converged)
                    {
                        CurrentMaterialStream.Phases[state].Properties.ionicStrength = isEquilibrium.IonicStrength;
                    }
                    else
                    {
                        // Fallback: direct calculation from composition
                        double totalZ2 = 0.0;
                        // The fallback computes I = ½ Σ xᵢ·zᵢ² over the ions of the requested
                        // phase, using mole fractions rather than molalities. For example, Na+ and
                        // Cl- at x = 0.01 each give 0.5·(0.01 + 0.01) = 0.01.
                        foreach (var c in CurrentMaterialStream.Phases[state].Compounds.Values)
                        {
                            if (c.ConstantProperties.IsIon)
                            {
                                double xi = c.MoleFraction.GetValueOrDefault();
                                int z = c.ConstantProperties.Charge;
                                totalZ2 += 0.5 * xi * z * z;
                            }
                        }
                        CurrentMaterialStream.Phases[state].Properties.ionicStrength = totalZ2;
                    }
                    break;
                default:
                    throw new CapeOpen.CapeThrmPropertyNotAvailableException();
            }
        }

        /// <summary>
        /// Fills the full property set of one phase: flows, per-compound volume flows and fugacity
        /// coefficients, then density, H, S, Cp, Cv, molecular weight, conductivity and
        /// viscosities. Phases that are not listed fall to index 0 and are handled as the overall
        /// mixture.
        /// </summary>
        public override void DW_CalcPhaseProps(Phase Phase)
        {
            double H, S, Cp, d, Z;
            Phase state = Phase.Mixture;
            double T, P;
            double massa = 0.0, n = 0.0, nl1 = 0.0, fase = 0.0;

            var result = new object();

            T = CurrentMaterialStream.Phases[0].Properties.temperature.GetValueOrDefault();
            P = CurrentMaterialStream.Phases[0].Properties.pressure.GetValueOrDefault();

            int state2 = 0;
            switch (Phase)
            {
                case Phase.Mixture:
                    state2 = 0;
                    state = Phase.Mixture;
                    break;
                case Phase.Vapor:
                    state2 = 2;
                    state = Phase.Vapor;
                    break;
                case Phase.Liquid1:
                    state2 = 3;
                    state = Phase.Liquid1;
                    break;
                case Phase.Liquid2:
                    state2 = 4;
                    state = Phase.Liquid2;
                    break;
                case Phase.Liquid3:
                    state2 = 5;
                    state = Phase.Liquid3;
                    break;
                case Phase.Liquid:
                    state2 = 1;
                    state = Phase.Liquid;
                    break;
                case Phase.Aqueous:
                    state2 = 6;
                    state = Phase.Aqueous;
                    break;
                case Phase.Solid:
                    state2 = 7;
                    state = Phase.Solid;
                    break;
            }

            // Only individual phases get flows. For example, a mixture molar flow of 10 with a
            // phase fraction of 0.3 gives a molar flow of 3, and with a molecular weight of 18 a
            // mass flow of 3·18/1000 = 0.054.
            if (state2 > 0)
            {
                nl1 = CurrentMaterialStream.Phases[0].Properties.molarflow.GetValueOrDefault();
                fase = CurrentMaterialStream.Phases[state2].Properties.molarfraction.GetValueOrDefault();
                n = nl1 * fase;
                CurrentMaterialStream.Phases[state2].Properties.molarflow = n;
                // The variable n is reused to hold the mass flow, converted from grams to
                // kilograms by the /1000.
                n = n * AUX_MMM(Phase) / 1000;
                CurrentMaterialStream.Phases[state2].Properties.massflow = n;
                DW_CalcCompVolFlow(state2);
                DW_CalcCompFugCoeff(Phase);
            }

            // Only Liquid1 gets the electrolyte-specific properties. They go through DW_CalcProp,
            // so the cached-equilibrium rules there apply, and they must run after the fugacity
            // call above.
            if (state2 == 3)
            {
                DW_CalcProp("osmoticcoefficient", Phase.Liquid1);
                DW_CalcProp("freezingpoint", Phase.Liquid1);
                DW_CalcProp("freezingpointdepression", Phase.Liquid1);
                DW_CalcProp("ph", Phase.Liquid1);
                DW_CalcProp("ionicstrength", Phase.Liquid1);

                // Populate per-compound activity coefficients from the equilibrium result.
                var eqResult = LastEquilibriumResult;
                // Only a converged equilibrium overrides the activity coefficients that
                // DW_CalcCompFugCoeff just set.
                if (eqResult != null && eqResult.Converged)
                {
                    foreach (var compound in CurrentMaterialStream.Phases[3].Compounds.Values)
                    {
                        if (eqResult.Species.TryGetValue(compound.Name, out var speciesResult) &&
                            speciesResult.Phase == SpeciesPhase.Aqueous)
                        {
                            // γ = 10^LogGamma, so a LogGamma of -0.1 gives about 0.794. The
                            // override applies only to compounds whose name is a key in the result
                            // and whose species lies in the aqueous phase; all others keep their
                            // earlier coefficient.
                            compound.ActivityCoeff = Math.Pow(10, speciesResult.LogGamma);
                        }
                    }
                }
            }

            var cprops = new List<ICompoundConstantProperties>();
            foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
            {
                cprops.Add(bc.ConstantProperties);
            }

            // Indices 3 to 6 are the separate liquid phases and the aqueous phase, which all use
            // the liquid correlations at their own index.
            if (state2 == 3 || state2 == 4 || state2 == 5 || state2 == 6)
            {
                d = AUX_LIQDENS(T, P, 0.0, state2);
                CurrentMaterialStream.Phases[state2].Properties.density = d;
                // Z = P/(R·ρ·T), with d·1000/MW read as the molar density. For water at d = 1000,
                // MW = 18.015, T = 298.15 and P = 101325, ρ is about 55509 and Z about 7.4e-4.
                CurrentMaterialStream.Phases[state2].Properties.compressibilityFactor = 1 / (8.314 * d * 1000 / AUX_MMM(Phase) * T / P);
                // Enthalpy and entropy come from the package's own DW_CalcEnthalpy and
                // DW_CalcEntropy with the phase mole fractions and the liquid state; Cv is then
                // set equal to Cp.
                H = DW_CalcEnthalpy((Array)RET_VMOL(state), T, P, State.Liquid);
                CurrentMaterialStream.Phases[state2].Properties.enthalpy = H;
                S = DW_CalcEntropy((Array)RET_VMOL(state), T, P, State.Liquid);
                CurrentMaterialStream.Phases[state2].Properties.entropy = S;
                Cp = m_elec.HeatCapacityCp(T, RET_VMOL(state), cprops);
                CurrentMaterialStream.Phases[state2].Properties.heatCapacityCp = Cp;
                CurrentMaterialStream.Phases[state2].Properties.heatCapacityCv = Cp;
                Cp = AUX_MMM(Phase);
                CurrentMaterialStream.Phases[state2].Properties.molecularWeight = Cp;
                // Molar enthalpy and entropy are the stored mass values times the molecular weight
                // written just before, so that assignment must stay first.
                Cp = CurrentMaterialStream.Phases[state2].Properties.enthalpy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
                CurrentMaterialStream.Phases[state2].Properties.molar_enthalpy = Cp;
                Cp = CurrentMaterialStream.Phases[state2].Properties.entropy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
                CurrentMaterialStream.Phases[state2].Properties.molar_entropy = Cp;
                Cp = AUX_CONDTL(T, state2);
                CurrentMaterialStream.Phases[state2].Properties.thermalConductivity = Cp;
                // Unlike the viscosity case in DW_CalcProp, this value is not scaled by the
                // Jones–Dole factor.
                Cp = AUX_LIQVISCm(T, P, state2);
                CurrentMaterialStream.Phases[state2].Properties.viscosity = Cp;
                // The kinematic viscosity divides by density.Value, which was set above in this
                // same branch.
                CurrentMaterialStream.Phases[state2].Properties.kinematic_viscosity = Cp / CurrentMaterialStream.Phases[state2].Properties.density.Value;
            }
            else if (state2 == 2)
            {
                // Vapor is treated as an ideal gas: Z is fixed at 1 and Cp and Cv are taken from
                // entries 1 and 2 of the ideal CpCv result.
                d = AUX_VAPDENS(T, P);
                CurrentMaterialStream.Phases[state2].Properties.density = d;
                H = DW_CalcEnthalpy((Array)RET_VMOL(state), T, P, State.Vapor);
                CurrentMaterialStream.Phases[state2].Properties.enthalpy = H;
                S = DW_CalcEntropy((Array)RET_VMOL(state), T, P, State.Vapor);
                CurrentMaterialStream.Phases[state2].Properties.entropy = S;
                Z = 1.0;
                CurrentMaterialStream.Phases[state2].Properties.compressibilityFactor = Z;
                Cp = AUX_CPm(Phase.Vapor, T);
                result = m_id.CpCv("V", T, P, RET_VMOL(Phase.Vapor), RET_VKij(), RET_VMAS(Phase.Vapor), RET_VTC(), RET_VPC(), RET_VCP(T), RET_VMM(), RET_VW(), RET_VZRa());
                CurrentMaterialStream.Phases[state2].Properties.heatCapacityCp = ((dynamic)result)[1];
                CurrentMaterialStream.Phases[state2].Properties.heatCapacityCv = ((dynamic)result)[2];
                Cp = AUX_MMM(Phase);
                CurrentMaterialStream.Phases[state2].Properties.molecularWeight = Cp;
                Cp = CurrentMaterialStream.Phases[state2].Properties.enthalpy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
                CurrentMaterialStream.Phases[state2].Properties.molar_enthalpy = Cp;
                Cp = CurrentMaterialStream.Phases[state2].Properties.entropy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
                CurrentMaterialStream.Phases[state2].Properties.molar_entropy = Cp;
                Cp = AUX_CONDTG(T, P);
                CurrentMaterialStream.Phases[state2].Properties.thermalConductivity = Cp;
                Cp = AUX_VAPVISCm(T, CurrentMaterialStream.Phases[state2].Properties.density.GetValueOrDefault(), AUX_MMM(Phase));
                CurrentMaterialStream.Phases[state2].Properties.viscosity = Cp;
                CurrentMaterialStream.Phases[state2].Properties.kinematic_viscosity = Cp / CurrentMaterialStream.Phases[state2].Properties.density.Value;
            }
            else if (state2 == 7)
            {
                // The solid phase stores density, enthalpy, entropy and a Cp equal to Cv. Z, molar
                // enthalpy and entropy, conductivity and both viscosities are written as zero.
                d = AUX_SOLIDDENS();
                CurrentMaterialStream.Phases[state2].Properties.density = d;
                H = DW_CalcEnthalpy((Array)RET_VMOL(state), T, P, State.Solid);
                CurrentMaterialStream.Phases[state2].Properties.enthalpy = H;
                S = DW_CalcEntropy((Array)RET_VMOL(state), T, P, State.Solid);
                CurrentMaterialStream.Phases[state2].Properties.entropy = S;
                Z = 1.0;
                CurrentMaterialStream.Phases[state2].Properties.compressibilityFactor = 0.0;
                Cp = AUX_SOLIDCP((Array)RET_VMAS(Phase), cprops, T);
                CurrentMaterialStream.Phases[state2].Properties.heatCapacityCp = Cp;
                CurrentMaterialStream.Phases[state2].Properties.heatCapacityCv = Cp;
                Cp = AUX_MMM(Phase);
                CurrentMaterialStream.Phases[state2].Properties.molecularWeight = Cp;
                Cp = CurrentMaterialStream.Phases[state2].Properties.enthalpy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
                CurrentMaterialStream.Phases[state2].Properties.molar_enthalpy = 0.0;
                Cp = CurrentMaterialStream.Phases[state2].Properties.entropy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
                CurrentMaterialStream.Phases[state2].Properties.molar_entropy = 0.0;
                Cp = AUX_CONDTG(T, P);
                CurrentMaterialStream.Phases[state2].Properties.thermalConductivity = 0.0;
                Cp = AUX_VAPVISCm(T, CurrentMaterialStream.Phases[state2].Properties.density.GetValueOrDefault(), AUX_MMM(Phase));
                CurrentMaterialStream.Phases[state2].Properties.viscosity = 0.0;
                CurrentMaterialStream.Phases[state2].Properties.kinematic_viscosity = 0.0;
            }
            else if (state2 == 1)
            {
                // Index 1, the combined liquid, is delegated to DW_CalcLiqMixtureProps; the
                // mixture and any unlisted phase go to DW_CalcOverallProps.
                DW_CalcLiqMixtureProps();
            }
            else
            {
                DW_CalcOverallProps();
            }

            if (state2 > 0)
            {
                // Volumetric flow is mass flow divided by the phase density. A zero or unset
                // density yields an infinite or NaN value rather than an exception.
                massa = nl1 * fase * AUX_MMM(Phase) / 1000.0;
                CurrentMaterialStream.Phases[state2].Properties.volumetric_flow = massa / CurrentMaterialStream.Phases[state2].Properties.density.GetValueOrDefault();
            }
        }

        /// <summary>
        /// Computes the solid phase (index 7) in the same way as the solid branch of
        /// DW_CalcPhaseProps, and also sets its mass fraction of the whole stream. Its constant
        /// properties come from DW_GetConstantProperties rather than from the stream's compound
        /// list.
        /// </summary>
        public override void DW_CalcSolidPhaseProps()
        {
            double H, S, Cp, d, Z;
            double T, P;
            T = CurrentMaterialStream.Phases[0].Properties.temperature.GetValueOrDefault();
            P = CurrentMaterialStream.Phases[0].Properties.pressure.GetValueOrDefault();

            double massa, nl3, nslid, fase;

            int state2 = 7;
            var state = Phase.Solid;

            // state2 is fixed at 7, so this block always runs.
            if (state2 > 0)
            {
                nl3 = CurrentMaterialStream.Phases[0].Properties.molarflow.GetValueOrDefault();
                fase = CurrentMaterialStream.Phases[state2].Properties.molarfraction.GetValueOrDefault();
                nslid = fase * nl3;
                CurrentMaterialStream.Phases[state2].Properties.molarflow = nslid;
                nslid = nslid * AUX_MMM(Phase.Solid) / 1000;
                CurrentMaterialStream.Phases[state2].Properties.massflow = nslid;
                massa = CurrentMaterialStream.Phases[0].Properties.massflow.GetValueOrDefault();
                // Solid mass flow divided by mixture mass flow. For example, a flow of 10 with a
                // fraction of 0.1 and MW 58.44 gives 0.05844; against a mixture mass flow of 0.2
                // that is a fraction of 0.2922. A zero mixture mass flow gives an infinite or NaN
                // result.
                CurrentMaterialStream.Phases[state2].Properties.massfraction = fase * nl3 * AUX_MMM(Phase.Solid) / 1000 / massa;
                DW_CalcCompVolFlow(state2);
                DW_CalcCompFugCoeff(state);
            }

            d = AUX_SOLIDDENS();
            CurrentMaterialStream.Phases[state2].Properties.density = d;
            H = DW_CalcEnthalpy((Array)RET_VMOL(state), T, P, State.Solid);
            CurrentMaterialStream.Phases[state2].Properties.enthalpy = H;
            S = DW_CalcEntropy((Array)RET_VMOL(state), T, P, State.Solid);
            CurrentMaterialStream.Phases[state2].Properties.entropy = S;
            Z = 1.0;
            CurrentMaterialStream.Phases[state2].Properties.compressibilityFactor = 0.0;
            Cp = AUX_SOLIDCP((Array)RET_VMAS(Phase.Solid), DW_GetConstantProperties(), T);
            CurrentMaterialStream.Phases[state2].Properties.heatCapacityCp = Cp;
            CurrentMaterialStream.Phases[state2].Properties.heatCapacityCv = Cp;
            Cp = AUX_MMM(Phase.Solid);
            CurrentMaterialStream.Phases[state2].Properties.molecularWeight = Cp;
            Cp = CurrentMaterialStream.Phases[state2].Properties.enthalpy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
            CurrentMaterialStream.Phases[state2].Properties.molar_enthalpy = 0.0;
            Cp = CurrentMaterialStream.Phases[state2].Properties.entropy.GetValueOrDefault() * CurrentMaterialStream.Phases[state2].Properties.molecularWeight.GetValueOrDefault();
            CurrentMaterialStream.Phases[state2].Properties.molar_entropy = 0.0;
            Cp = AUX_CONDTG(T, P);
            CurrentMaterialStream.Phases[state2].Properties.thermalConductivity = 0.0;
            Cp = AUX_VAPVISCm(T, CurrentMaterialStream.Phases[state2].Properties.density.GetValueOrDefault(), AUX_MMM(Phase.Solid));
            CurrentMaterialStream.Phases[state2].Properties.viscosity = 0.0;
            CurrentMaterialStream.Phases[state2].Properties.kinematic_viscosity = 0.0;
        }

        /// <summary>
        /// Builds the enthalpy from the ideal-gas enthalpy change from 298.15 K to T. Liquids
        /// subtract the heat of vaporisation and the electrolyte liquid enthalpy, solids further
        /// subtract the heat of fusion and the solid enthalpy, and vapor keeps only the ideal term.
        /// P does not enter the result.
        /// </summary>
        public override double DW_CalcEnthalpy(Array Vx0, double T, double P, State st)
        {
            double H = 0.0;

            var cprops = new List<ICompoundConstantProperties>();
            foreach (ICompound bc in CurrentMaterialStream.Phases[0].Compounds.Values)
            {
                cprops.Add(bc.ConstantProperties);
            }

            // OfType<double> keeps only elements that are doubles, so an array of any other
            // element type yields a shorter or empty composition.
            var Vx = Vx0.OfType<double>().ToArray();

            switch (st)
            {
                case State.Liquid:
                    H = RET_Hid(298.15, T, Vx) - RET_HVAPM(this.AUX_CONVERT_MOL_TO_MASS(Vx), T) - m_elec.LiquidEnthalpy(T, Vx, cprops, RET_UnitaryVector(), RET_UnitaryVector());
                    break;
                case State.Solid:
                    H = RET_Hid(298.15, T, Vx) - RET_HVAPM(this.AUX_CONVERT_MOL_TO_MASS(Vx), T) - m_elec.LiquidEnthalpy(T, Vx, cprops, RET_UnitaryVector(), RET_UnitaryVector()) - RET_HFUSM(this.AUX_CONVERT_MOL_TO_MASS(Vx), T) - m_elec.SolidEnthalpy(T, Vx, cprops);
                    break;
                case State.Vapor:
                    H = RET_Hid(298.15, T, Vx);
                    break;
            }

            return H;
        }

        /// <summary>
        /// Reports zero departure for every state, so this package adds no non-ideal enthalpy
        /// correction.
        /// </summary>
        public override double DW_CalcEnthalpyDeparture(Array Vx, double T, double P, State st)
        {
            return 0;
        }

        /// <summary>
        /// Entropy follows the same layering as enthalpy, with each latent heat divided by T. For
        /// example, a heat of vaporisation of 2257 at 373.15 K removes about 6.05 from the ideal
        /// entropy for a liquid.
        /// </summary>
        public override double DW_CalcEntropy(Array Vx0, double T, double P, State st)
        {
            var Vx = Vx0.OfType<double>().ToArray();
            switch (st)
            {
                case State.Liquid:
                    return RET_Sid(298.15, T, P, Vx) - RET_HVAPM(this.AUX_CONVERT_MOL_TO_MASS(Vx), T) / T;
                case State.Solid:
                    return RET_Sid(298.15, T, P, Vx) - RET_HVAPM(this.AUX_CONVERT_MOL_TO_MASS(Vx), T) / T - RET_HFUSM(this.AUX_CONVERT_MOL_TO_MASS(Vx), T) / T;
                case State.Vapor:
                    return RET_Sid(298.15, T, P, Vx);
                default:
                    // Any other state returns 0.
                    return 0.0;
            }
        }

        public override double DW_CalcEntropyDeparture(Array Vx, double T, double P, State st)
        {
            return 0;
        }

        /// <summary>
        /// Takes the base K-values and pins every ion, salt and hydrated salt to 1e-10, so these
        /// species stay almost entirely out of the vapor. The counter assumes that the
        /// constant-property list and the K-value array share the same compound order.
        /// </summary>
        public override double[] DW_CalcKvalue(double[] Vx, double[] Vy, double T, double P, string type = "LV")
        {
            var Kval = base.DW_CalcKvalue(Vx, Vy, T, P, type);
            var constprops = this.DW_GetConstantProperties();
            var count = 0;
            foreach (var cp in constprops)
            {
                if (cp.IsIon || cp.IsSalt || cp.IsHydratedSalt)
                {
                    Kval[count] = 1e-10;
                }
                count += 1;
            }
            return Kval;
        }

        /// <summary>
        /// Vapor pressure with ions and salts treated as practically non-volatile.
        /// </summary>
        public override double AUX_PVAPi(String sub1, double T)
        {
            // Finds the compound by exact, case-sensitive name and takes the first match.
            var ion = this.DW_GetConstantProperties().Where(x => x.Name == sub1).FirstOrDefault();

            // Ions and salts get a fixed 0.0001 at every temperature; hydrated salts, unlike in
            // DW_CalcKvalue, use the base vapor pressure.
            if (ion.IsIon || ion.IsSalt)
            {
                return 0.0001;
            }
            else
            {
                return base.AUX_PVAPi(sub1, T);
            }
        }

        /// <summary>
        /// Bubble point pressure at the given temperature, from the liquid fugacity
        /// coefficients of the volatile (non-ionic, non-salt) species.
        /// </summary>
        public BubblePointResult BubblePointAtT(double T)
        {
            // Sums xᵢ·φᵢ·101325 over the species that are neither ions nor salts, with φ for the
            // liquid evaluated at 101325 Pa. Each term serves as that species' partial pressure.
            // For example, x = 0.9 with φ·101325 = 3169 contributes 2852 Pa. Vapor fractions are
            // each term divided by the total.
            var cprops = DW_GetConstantProperties();
            // Missing inputs return a non-converged result with a message instead of throwing.
            if (cprops == null || cprops.Count == 0)
                return new BubblePointResult { Converged = false, Message = "Propriedades constantes não disponíveis." };

            var comps = CurrentMaterialStream.Phases[0].Compounds.Values.ToList();
            int n = comps.Count;
            if (n == 0) return new BubblePointResult { Converged = false, Message = "Nenhum componente na corrente." };
            var Vx = comps.Select(c => c.MoleFraction.GetValueOrDefault()).ToArray();

            double[] phi;
            try
            {
                // Any exception from the fugacity call is caught and its text is returned in
                // Message, with T filled in.
                phi = DW_CalcFugCoeff(Vx, T, 101325.0, State.Liquid);
            }
            catch (Exception ex)
            {
                return new BubblePointResult { Temperature = T, Converged = false,
                    Message = "Falha em DW_CalcFugCoeff: " + ex.Message };
            }

            double Ptotal = 0.0;
            // Limits the loop to the shorter of the two lists, so entries beyond it stay zero.
            int len = Math.Min(n, cprops.Count);
            for (int i = 0; i < len; i++)
            {
                if (!cprops[i].IsIon && !cprops[i].IsSalt)
                    Ptotal += Vx[i] * phi[i] * 101325.0;
            }

            // A total below 1 Pa is taken to mean there are no volatile species, and the result is
            // not converged.
            if (Ptotal < 1.0)
                return new BubblePointResult { Temperature = T, Pressure = Ptotal, Converged = false,
                    Message = "P_bub < 1 Pa: sem espécies voláteis ou composição inválida." };

            var yVapor = new double[n];
            for (int i = 0; i < len; i++)
                yVapor[i] = cprops[i].IsIon || cprops[i].IsSalt ? 0.0 : Vx[i] * phi[i] * 101325.0 / Ptotal;

            return new BubblePointResult
            {
                Temperature = T,
                Pressure = Ptotal,
                VaporComposition = yVapor,
                Converged = true,
                Message = ""
            };
        }

        /// <summary>
        /// Bubble point temperature at the given pressure: find T where the bubble
        /// pressure equals P, by bisection on [250, 647] K followed by Newton refinement.
        /// </summary>
        public BubblePointResult BubblePointAtP(double P)
        {
            // Finds T in [250, 647] K where the bubble sum equals P, solving f(T) = sum/P − 1 = 0.
            // The stream composition is read once at the start.
            var cprops = DW_GetConstantProperties();
            if (cprops == null || cprops.Count == 0)
                return new BubblePointResult { Converged = false, Message = "Propriedades constantes não disponíveis." };

            var comps = CurrentMaterialStream.Phases[0].Compounds.Values.ToList();
            int n = comps.Count;
            if (n == 0) return new BubblePointResult { Converged = false, Message = "Nenhum componente na corrente." };
            var Vx = comps.Select(c => c.MoleFraction.GetValueOrDefault()).ToArray();

            Func<double, double> fBub = T => CalcBubbleSum(T, Vx, cprops) / P - 1.0;

            // The root must be bracketed. If f(250) > 0, the bubble pressure already exceeds P at
            // the lower bound; if f(647) < 0, it stays below P even at the upper bound. Both cases
            // return non-converged.
            double Flo = fBub(250.0), Fhi = fBub(647.0);
            if (Flo > 0.0)
                return new BubblePointResult { Pressure = P, Converged = false,
                    Message = "P < P_bub(250 K): a mistura já está parcialmente vaporizada nessa faixa." };
            if (Fhi < 0.0)
                return new BubblePointResult { Pressure = P, Converged = false,
                    Message = "P > P_bub(647 K): ponto de bolha não encontrado abaixo de 647 K." };

            // Interval bisection.
            double lo = 250.0, hi = 647.0;
            double Tmid = 250.0;
            // At most 60 halvings, ending when |f| < 1e-6 or the interval is narrower than 0.001
            // K. Starting from a 397 K width, about 19 halvings reach that width (397/2^19 ≈
            // 7.6e-4).
            for (int iter = 0; iter < 60; iter++)
            {
                Tmid = 0.5 * (lo + hi);
                double val = fBub(Tmid);
                if (Math.Abs(val) < 1e-6 || (hi - lo) < 0.001) break;
                // Comparing signs with Flo keeps the root between lo and hi.
                if (Flo * val < 0) { hi = Tmid; Fhi = val; }
                else { lo = Tmid; Flo = val; }
            }

            // Newton refinement.
            double T = Tmid;
            // Up to 5 Newton steps with a central difference, h = max(T·1e-5, 0.05); near 373 K
            // that gives h = 0.05 K. Each step is clamped to [200, 697] K, which is wider than the
            // bisection bracket.
            for (int newton = 0; newton < 5; newton++)
            {
                double val = fBub(T);
                if (Math.Abs(val) < 1e-8) break;
                double h = Math.Max(T * 1e-5, 0.05);
                double deriv = (fBub(T + h) - fBub(T - h)) / (2 * h);
                // A nearly flat f stops refinement and keeps the current T.
                if (Math.Abs(deriv) < 1e-15) break;
                T -= val / deriv;
                T = Math.Max(200.0, Math.Min(697.0, T));
            }

            // The final T is evaluated again through BubblePointAtT to get the vapor composition.
            // Convergence needs a residual below 1e-4 and a converged call; otherwise the vapor
            // composition is n zeros and Message explains why.
            var bubbleAtT = BubblePointAtT(T);
            double residual = Math.Abs(fBub(T));
            bool okResidual = residual < 1e-4 && bubbleAtT.Converged;
            return new BubblePointResult
            {
                Temperature = T,
                Pressure = P,
                VaporComposition = bubbleAtT.Converged ? bubbleAtT.VaporComposition : new double[n],
                Converged = okResidual,
                Message = okResidual ? ""
                    : (string.IsNullOrEmpty(bubbleAtT.Message)
                       ? string.Format("Resíduo final = {0:G4}", residual)
                       : string.Format("Resíduo final = {0:G4}; {1}", residual, bubbleAtT.Message))
            };
        }

        /// <summary>
        /// Same volatile sum as BubblePointAtT, without vapor fractions. A failed fugacity call
        /// returns 0, which makes f equal to -1 in BubblePointAtP, so that T is treated as below
        /// the bubble point.
        /// </summary>
        private double CalcBubbleSum(double T, double[] Vx, List<ICompoundConstantProperties> cprops)
        {
            double[] phi;
            try
            {
                phi = DW_CalcFugCoeff(Vx, T, 101325.0, State.Liquid);
            }
            catch
            {
                return 0.0;
            }
            double sum = 0.0;
            int len = Math.Min(Vx.Length, cprops.Count);
            for (int i = 0; i < len; i++)
            {
                if (!cprops[i].IsIon && !cprops[i].IsSalt)
                    sum += Vx[i] * phi[i] * 101325.0;
            }
            return sum;
        }

        public override WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms.FlashAlgorithm FlashBase
        {
            get
            {
                // A new ElectrolyteFlash is created on every read, so no flash state carries over
                // between calls through this property.
                var myflash = new WELNOLIO.Extensions.PropertyPackages.Electrolytes.Equilibrium.ElectrolyteFlash();
                return myflash;
            }
        }

        /// <summary>
        /// Performs the electrolyte flash for the given specifications, verifies the element
        /// balance and stores phase fractions, compositions, enthalpy and entropy in the
        /// current material stream.
        /// </summary>
        public override void DW_CalcEquilibrium(FlashSpec spec1, FlashSpec spec2)
        {
            // The stream is marked as not at equilibrium until the very end. If the flash or any
            // later step throws, it stays marked that way.
            CurrentMaterialStream.AtEquilibrium = false;

            double T, P, H, S, VAP;
            // The specifications are read before the phases are cleared; VAP in particular lives
            // in the vapor phase, which the clearing below resets.
            T = CurrentMaterialStream.Phases[0].Properties.temperature.GetValueOrDefault();
            P = CurrentMaterialStream.Phases[0].Properties.pressure.GetValueOrDefault();
            H = CurrentMaterialStream.Phases[0].Properties.enthalpy.GetValueOrDefault();
            S = CurrentMaterialStream.Phases[0].Properties.entropy.GetValueOrDefault();
            VAP = CurrentMaterialStream.Phases[2].Properties.molarfraction.GetValueOrDefault();
            var F = CurrentMaterialStream.Phases[0].Properties.molarflow.GetValueOrDefault();

            // The mixture phase (index 0) is not cleared, so its flow and specifications survive
            // for the flash.
            DW_ZerarPhaseProps(Phase.Vapor);
            DW_ZerarPhaseProps(Phase.Liquid);
            DW_ZerarPhaseProps(Phase.Liquid1);
            DW_ZerarPhaseProps(Phase.Liquid2);
            DW_ZerarPhaseProps(Phase.Liquid3);
            DW_ZerarPhaseProps(Phase.Aqueous);
            DW_ZerarPhaseProps(Phase.Solid);

            DW_ZerarComposicoes(Phase.Vapor);
            DW_ZerarComposicoes(Phase.Liquid);
            DW_ZerarComposicoes(Phase.Liquid1);
            DW_ZerarComposicoes(Phase.Liquid2);
            DW_ZerarComposicoes(Phase.Liquid3);
            DW_ZerarComposicoes(Phase.Aqueous);
            DW_ZerarComposicoes(Phase.Solid);

            object[] result;

            var resultObj = new object();

            var flashAlgorithm = this.FlashBase;
            // The flash receives the mixture mole fractions as its feed composition.
            var Vz = this.RET_VMOL(Phase.Mixture);

            // Supported pairs are T/P, T/VAP, P/H, P/S and P/VAP; every other pair throws
            // NotSupportedException. The solver's T or P from the stream is passed as its initial
            // estimate.
            switch (spec1)
            {
                case FlashSpec.T:
                    switch (spec2)
                    {
                        case FlashSpec.P:
                            resultObj = flashAlgorithm.Flash_PT(Vz, P, T, this);
                            break;
                        case FlashSpec.VAP:
                            resultObj = flashAlgorithm.Flash_TV(Vz, T, VAP, P, this);
                            break;
                        default:
                            throw new NotSupportedException("Flash specification " + spec1.ToString() + " + " + spec2.ToString() +
                                " is not supported " + "for electrolyte property packages.");
                    }
                    break;
                case FlashSpec.P:
                    switch (spec2)
                    {
                        case FlashSpec.H:
                            resultObj = flashAlgorithm.Flash_PH(Vz, P, H, T, this);
                            break;
                        case FlashSpec.S:
                            resultObj = flashAlgorithm.Flash_PS(Vz, P, S, T, this);
                            break;
                        case FlashSpec.VAP:
                            resultObj = flashAlgorithm.Flash_PV(Vz, P, VAP, T, this);
                            break;
                        default:
                            throw new NotSupportedException("Flash specification " + spec1.ToString() + " + " + spec2.ToString() +
                                " is not supported " + "for electrolyte property packages.");
                    }
                    break;
                default:
                    throw new NotSupportedException("Flash specification " + spec1.ToString() + " + " + spec2.ToString() +
                        " is not supported " + "for electrolyte property packages.");
            }

            // The flash result array is laid out as [0] liquid amount, [1] vapor amount, [2]
            // liquid mole fractions, [3] vapor mole fractions, [4] the solved T or P, then the
            // second-liquid amount, its mole fractions, the solid amount and its mole fractions:
            // at [5]..[8] for T/P, at [7]..[10] for the others (iterations and K-values first).
            result = (object[])resultObj;
            // The offset o points at the second-liquid amount: 5 for T/P and 7 for every other
            // specification.
            int o = spec1 == FlashSpec.T && spec2 == FlashSpec.P ? 5 : 7;

            double nl = Convert.ToDouble(result[0]);
            double nv = Convert.ToDouble(result[1]);
            var xl = (double[])result[2];
            var xv = (double[])result[3];
            var nl2 = Convert.ToDouble(result[o]);
            var xl2 = (double[])result[o + 1];
            var sF = Convert.ToDouble(result[o + 2]);
            var xs = (double[])result[o + 3];

            // For each element, slot 0 accumulates the feed (zᵢ times atom count), and slots 1 to
            // 4 accumulate liquid, vapor, second liquid and solid (phase amount times xᵢ times
            // atom count). For example, feed 0.5 against a phase sum of 0.5000006 differs by 6e-7,
            // below the 1e-6 relative limit, so no warning is raised.
            try
            {
                // Element balance verification: check that total feed ≈ sum of all flash phases
                // per element.
                var chkCompounds = CurrentMaterialStream.Phases[0].Compounds.Values.ToList();
                int chkLen = Math.Min(chkCompounds.Count, Vz.Length);
                var chkFeedPerElement = new Dictionary<string, double[]>(StringComparer.Ordinal);
                for (int i = 0; i < chkLen; i++)
                {
                    var elCP = chkCompounds[i].ConstantProperties?.Elements;
                    if (elCP == null) continue;
                    // Elements is enumerated as non-generic key/value entries whose values are
                    // converted to doubles; entries with an empty key are skipped.
                    foreach (System.Collections.DictionaryEntry entry in elCP)
                    {
                        string elemName = entry.Key?.ToString();
                        if (string.IsNullOrEmpty(elemName)) continue;
                        double natio = Convert.ToDouble(entry.Value);
                        if (!chkFeedPerElement.TryGetValue(elemName, out var list))
                            chkFeedPerElement[elemName] = list = new double[5];
                        list[0] += Vz[i] * natio;
                        // Each phase vector is checked for length, so a shorter vector simply
                        // contributes nothing for the missing compounds.
                        if (i < xl.Length) list[1] += nl * xl[i] * natio;
                        if (i < xv.Length) list[2] += nv * xv[i] * natio;
                        if (i < xl2.Length) list[3] += nl2 * xl2[i] * natio;
                        if (i < xs.Length) list[4] += sF * xs[i] * natio;
                    }
                }
                foreach (var kv in chkFeedPerElement)
                {
                    double expected = kv.Value[0];
                    double actual = kv.Value[1] + kv.Value[2] + kv.Value[3] + kv.Value[4];
                    double diff = Math.Abs(actual - expected);
                    double reference = Math.Max(Math.Abs(expected), 1.0);
                    if (diff > 1e-9 && diff / reference > 1e-6)
                    {
                        // A warning is raised only when the difference exceeds both 1e-9 absolute
                        // and 1e-6 relative to max(|feed|, 1). With no flowsheet attached, nothing
                        // is shown.
                        Flowsheet?.ShowMessage(
                            "[ElectrolyteFlash] Element balance violated for '" + kv.Key + "': " +
                            string.Format("feed={0:E6}, flash_sum={1:E6}, diff={2:E3} ", expected, actual, diff) +
                            string.Format("(L={0:E6}, V={1:E6}, L2={2:E6}, S={3:E6})",
                                kv.Value[1], kv.Value[2], kv.Value[3], kv.Value[4]),
                            WELNOLIO.Interfaces.IFlowsheet.MessageType.Warning, "");
                    }
                }
            }
            catch (Exception chkEx)
            {
                // Diagnostic only — never propagates a failure to the user.
                Console.WriteLine("[ElectrolyteFlash] Element balance check skipped: " + chkEx.Message);
            }

            // update T and/or P if calculated

            switch (spec1)
            {
                // Flashes with P fixed return the solved T in entry 4; T/VAP returns P there; T/P
                // keeps both inputs.
                case FlashSpec.P:
                    T = Convert.ToDouble(result[4]);
                    break;
                case FlashSpec.T:
                    if (spec2 == FlashSpec.VAP)
                    {
                        P = Convert.ToDouble(result[4]);
                    }
                    break;
            }

            // Proceed with normalisation and property computation
            double fsum = nl + nv + sF + nl2;
            // A sum this small is replaced by 1, so the fractions stay finite.
            if (fsum < 1e-30) fsum = 1.0; // Safety fallback
            double[] Liq = { nl / fsum, nv / fsum, sF / fsum, nl2 / fsum };

            // The mixture molar flow is rescaled by the phase-amount sum unless it is zero.
            if (F > 1e-30)
                CurrentMaterialStream.Phases[0].Properties.molarflow = F * fsum;

            // Liquid1 is index 3, Liquid2 index 4, vapor index 2 and solid index 7.
            CurrentMaterialStream.Phases[3].Properties.molarfraction = Liq[0];
            CurrentMaterialStream.Phases[4].Properties.molarfraction = Liq[3];
            CurrentMaterialStream.Phases[2].Properties.molarfraction = Liq[1];
            CurrentMaterialStream.Phases[7].Properties.molarfraction = Liq[2];

            // Vapor compounds get a fugacity coefficient of 1; the other phases get 0; every phase
            // gets an activity coefficient of 0.
            SetPhaseCompositions(3, xl, 0.0, 0.0);
            SetPhaseCompositions(4, xl2, 0.0, 0.0);
            SetPhaseCompositions(2, xv, 1.0, 0.0);
            SetPhaseCompositions(7, xs, 0.0, 0.0);

            double m3 = 0.0, m4 = 0.0, m2 = 0.0, m7 = 0.0;
            // The molecular weight is evaluated only for phases that are present, so absent phases
            // contribute nothing to m, the mass per mole of mixture.
            if (Liq[0] > 0.0) m3 = AUX_MMM(Phase.Liquid1);
            if (Liq[3] > 0.0) m4 = AUX_MMM(Phase.Liquid2);
            if (Liq[1] > 0.0) m2 = AUX_MMM(Phase.Vapor);
            if (Liq[2] > 0.0) m7 = AUX_MMM(Phase.Solid);

            double m = Liq[0] * m3 + Liq[3] * m4 + Liq[1] * m2 + Liq[2] * m7;

            // If every phase has zero mass, the mass fractions keep the values left by the
            // clearing above.
            if (m > 0.0)
            {
                CurrentMaterialStream.Phases[3].Properties.massfraction = Liq[0] * m3 / m;
                CurrentMaterialStream.Phases[4].Properties.massfraction = Liq[3] * m4 / m;
                CurrentMaterialStream.Phases[2].Properties.massfraction = Liq[1] * m2 / m;
                CurrentMaterialStream.Phases[7].Properties.massfraction = Liq[2] * m7 / m;
            }

            double H2 = 0.0, H4 = 0.0, H5 = 0.0, H7 = 0.0;
            // Phase enthalpies are computed only for phases that are present, and the mixture
            // enthalpy is their sum weighted by mass fraction.
            if (Liq[0] > 0.0) H2 = DW_CalcEnthalpy(xl, T, P, State.Liquid);
            if (Liq[3] > 0.0) H4 = DW_CalcEnthalpy(xl2, T, P, State.Liquid);
            if (Liq[1] > 0.0) H5 = DW_CalcEnthalpy(xv, T, P, State.Vapor);
            if (Liq[2] > 0.0) H7 = DW_CalcEnthalpy(xs, T, P, State.Solid);

            H = CurrentMaterialStream.Phases[3].Properties.massfraction.GetValueOrDefault() * H2 +
                CurrentMaterialStream.Phases[4].Properties.massfraction.GetValueOrDefault() * H4 +
                CurrentMaterialStream.Phases[2].Properties.massfraction.GetValueOrDefault() * H5 +
                CurrentMaterialStream.Phases[7].Properties.massfraction.GetValueOrDefault() * H7;

            double S2 = 0.0, S4 = 0.0, S5 = 0.0, S7 = 0.0;
            // Entropy is combined the same way as enthalpy, with mass-fraction weights.
            if (Liq[0] > 0.0) S2 = DW_CalcEntropy(xl, T, P, State.Liquid);
            if (Liq[3] > 0.0) S4 = DW_CalcEntropy(xl2, T, P, State.Liquid);
            if (Liq[1] > 0.0) S5 = DW_CalcEntropy(xv, T, P, State.Vapor);
            if (Liq[2] > 0.0) S7 = DW_CalcEntropy(xs, T, P, State.Solid);

            S = CurrentMaterialStream.Phases[3].Properties.massfraction.GetValueOrDefault() * S2 +
                CurrentMaterialStream.Phases[4].Properties.massfraction.GetValueOrDefault() * S4 +
                CurrentMaterialStream.Phases[2].Properties.massfraction.GetValueOrDefault() * S5 +
                CurrentMaterialStream.Phases[7].Properties.massfraction.GetValueOrDefault() * S7;

            double sumMolar = 0.0, sumMass = 0.0;
            // Sums the molar and mass fractions of the enabled phase mappings. If the molar total
            // misses 1 by more than 1e-6, each enabled phase with no molar-fraction value receives
            // the remainder.
            foreach (var info in PhaseMappings.Values)
            {
                if (info.PhaseLabel != "Disabled")
                {
                    sumMolar += CurrentMaterialStream.Phases[info.DWPhaseIndex].Properties.molarfraction.GetValueOrDefault();
                    sumMass += CurrentMaterialStream.Phases[info.DWPhaseIndex].Properties.massfraction.GetValueOrDefault();
                }
            }

            if (Math.Abs(sumMolar - 1) > 0.000001)
            {
                foreach (var info in PhaseMappings.Values)
                {
                    if (info.PhaseLabel != "Disabled")
                    {
                        if (!CurrentMaterialStream.Phases[info.DWPhaseIndex].Properties.molarfraction.HasValue)
                        {
                            CurrentMaterialStream.Phases[info.DWPhaseIndex].Properties.molarfraction = 1 - sumMolar;
                            CurrentMaterialStream.Phases[info.DWPhaseIndex].Properties.massfraction = 1 - sumMass;
                        }
                    }
                }
            }

            // The solved T and P and the weighted H and S are written back to the mixture phase
            // before the stream is marked at equilibrium.
            CurrentMaterialStream.Phases[0].Properties.temperature = T;
            CurrentMaterialStream.Phases[0].Properties.pressure = P;
            CurrentMaterialStream.Phases[0].Properties.enthalpy = H;
            CurrentMaterialStream.Phases[0].Properties.entropy = S;

            CurrentMaterialStream.AtEquilibrium = true;
        }

        /// <summary>
        /// Assigns mole fractions by compound enumeration order, so moleFracs needs at least one
        /// entry per compound; partial volume and pressure are reset to zero. Mass fractions are
        /// set in a second loop, only after every mole fraction is in place, so a conversion that
        /// reads the phase composition sees the complete new values.
        /// </summary>
        private void SetPhaseCompositions(int phaseIndex, double[] moleFracs, double fugCoeff, double actCoeff)
        {
            int i = 0;
            foreach (var compound in CurrentMaterialStream.Phases[phaseIndex].Compounds.Values)
            {
                compound.MoleFraction = moleFracs[i];
                compound.FugacityCoeff = fugCoeff;
                compound.ActivityCoeff = actCoeff;
                compound.PartialVolume = 0.0;
                compound.PartialPressure = 0.0;
                i += 1;
            }
            foreach (var compound in CurrentMaterialStream.Phases[phaseIndex].Compounds.Values)
            {
                compound.MassFraction = AUX_CONVERT_MOL_TO_MASS(compound.Name, phaseIndex);
            }
        }
    }
}
