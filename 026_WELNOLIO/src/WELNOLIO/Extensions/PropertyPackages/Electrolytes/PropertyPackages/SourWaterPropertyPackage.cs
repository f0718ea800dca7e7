/*
 * Provides a sour-water property package. Liquid K-values and fugacity coefficients come from
 * partial pressures that an Edwards model computes at a pH found by PHSolver, and vapor-pressure
 * or Henry-type correlations act as the fallback. The pH, K-value, fugacity and speciation paths
 * each locate water, H2S, CO2, NH3 and HCN by compound name in the current stream's first phase
 * and scale their liquid fractions relative to water. DW_CalcPhaseProps runs the base calculation
 * first, then stores pH and ionic strength and scales viscosity and thermal conductivity by
 * ion-based factors. Every path reads CurrentMaterialStream, so that stream must be set before
 * these methods are called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Equilibrium;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.Viscosity;
using SourWater.Thermodynamics;
using WELNOLIO.Interfaces.Enums;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{
    /// <summary>
    /// Sour Water Property Package (Activity Coefficient).
    ///
    /// Thermodynamic Models:
    /// - Liquid:  Edwards Model + PH Solver
    /// - Vapor:   Ideal (unit fugacity coefficients)
    /// - Viscosity:   Jones-Dole Correlations
    /// - Thermal:     Riedel Formulation
    ///
    /// Phase Equilibrium:
    /// - Liquid (Activity Coefficient): Edwards Model via DW_CalcKvalue3
    /// - Liquid (Fugacity Coefficient): Edwards Model via DW_CalcFugCoeff
    /// - K-values: K_i = P_i / (x_i * P) from the Edwards Model partial pressures
    ///
    /// Speciation:
    /// - pH calculated via PHSolver (SourWater.Thermodynamics)
    /// - Jones-Dole viscosity correction uses ion species from speciation
    /// - Riedel thermal conductivity correction uses ion species from speciation
    /// </summary>
    public class SourWaterPropertyPackage : ActivityCoefficientPropertyPackage
    {

        /// <summary>
        /// The comode flag is passed straight to the base package. The activity model starts as an
        /// Edwards model built at 298.15, but the equilibrium routines below build their own models
        /// at the flash temperature.
        /// </summary>
        public SourWaterPropertyPackage(bool comode) : base(comode)
        {
            ComponentName = "Sour Water";
            ComponentDescription = "Sour Water model";
            m_act = new SourWater.Thermodynamics.EdwardsModel(298.15);
        }

        /// <summary>
        /// Sets the same name, description and activity model as the flagged constructor, with
        /// comode fixed to false.
        /// </summary>
        public SourWaterPropertyPackage() : base(false)
        {
            ComponentName = "Sour Water";
            ComponentDescription = "Sour Water model";
            m_act = new SourWater.Thermodynamics.EdwardsModel(298.15);
        }

        // Constants
        private const double GasConstant = 8.31447;

        #region Overrides of Parent Class Methods

        /// <summary>
        /// Checks interaction parameters for the given mixture.
        /// Sour Water needs no binary interaction parameters, so always returns true.
        /// </summary>
        public override bool CheckMissingInteractionParameters(double[] Vx)
        {
            // No interaction-parameter check is made, so callers never see this mixture reported
            // as missing parameters.
            return true;
        }

        /// <summary>
        /// Runs the base post material stream set routine.
        /// </summary>
        public override void RunPostMaterialStreamSetRoutine()
        {
            base.RunPostMaterialStreamSetRoutine();
        }

        /// <summary>
        /// Returns a new instance of the property package.
        /// </summary>
        public override object ReturnInstance(string typename)
        {
            return new SourWaterPropertyPackage();
        }

        /// <summary>
        /// Saves the property package data.
        /// </summary>
        public override List<XElement> SaveData()
        {
            // Saving is refused with an exception when the access level is below 2. At level 2 or
            // higher, the base package's data is returned unchanged.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
            {
                throw new Exception("[" + ComponentName + "] You need a higher level WELNOLIO Patreon subscription " +
                    "to save data from this component. Go to https://subscriptions.example/upgrade to upgrade your membership and try again.");
            }

            return base.SaveData();
        }

        /// <summary>
        /// Clones the property package.
        /// </summary>
        public override PropertyPackage Clone()
        {
            // The copy is built from a fresh instance of the runtime type loaded with this
            // package's saved settings. It then receives a new "PP-" prefixed GUID, so the clone
            // never shares UniqueID with its source.
            var data = base.SaveData();
            PropertyPackage newpp = (PropertyPackage)Activator.CreateInstance(this.GetType());
            newpp.LoadData(data);
            newpp.UniqueID = "PP-" + Guid.NewGuid().ToString();
            return newpp;
        }

        /// <summary>
        /// Returns the flash algorithm used for phase equilibrium calculations.
        /// </summary>
        public override FlashAlgorithm FlashBase
        {
            get
            {
                // A new SWFlash is created on every read of this property, so no flash state
                // carries over between calls.
                return new SWFlash();
            }
        }

        /// <summary>
        /// Returns the pH of the current material stream.
        /// Returns 7.0 if not available.
        /// </summary>
        public override object GetArguments()
        {
            try
            {
                // Every early exit and every caught exception returns 7.0. A caller cannot tell a
                // computed neutral pH from missing data.
                if (CurrentMaterialStream == null) return 7.0;
                double T = CurrentMaterialStream.Phases[0].Properties.temperature.GetValueOrDefault();
                if (T < 1.0) return 7.0;
                
                double[] molesF = RET_VMOL(Phase.Liquid1);
                if (molesF == null || molesF.Length == 0) return 7.0;
                
                var constProps = new List<ICompoundConstantProperties>();
                // The compound list from phase 0 is indexed in parallel with the liquid mole
                // array. Position i in both is assumed to be the same compound.
                foreach (var c in CurrentMaterialStream.Phases[0].Compounds.Values)
                    constProps.Add(c.ConstantProperties);
                
                int n = molesF.Length;
                int iH2S = -1, iCO2 = -1, iNH3 = -1, iHCN = -1, iW = -1;
                // Components are matched by exact name. If a name appears twice, its last index
                // wins; compounds with any other name are ignored.
                for (int i = 0; i < n; i++)
                {
                    string name = constProps[i].Name;
                    if (name == "Carbon dioxide") iCO2 = i;
                    else if (name == "Hydrogen sulfide") iH2S = i;
                    else if (name == "Water") iW = i;
                    else if (name == "Ammonia") iNH3 = i;
                    else if (name == "Hydrogen cyanide") iHCN = i;
                }
                
                // Without water, or with a water fraction below 1e-10, the division by waterFrac
                // below would be meaningless, so neutral pH is returned.
                if (iW < 0 || molesF[iW] < 1e-10) return 7.0;
                
                // Convert mole fractions to mol/kg_water
                double waterFrac = molesF[iW];
                // Each solute fraction is divided by the water fraction and multiplied by 55.5.
                // For example, x_H2S = 0.01 with x_W = 0.98 gives 0.01 / 0.98 * 55.5 ≈ 0.566.
                double H2S = iH2S >= 0 ? molesF[iH2S] / waterFrac * 55.5 : 0.0;
                double NH3 = iNH3 >= 0 ? molesF[iNH3] / waterFrac * 55.5 : 0.0;
                double CO2 = iCO2 >= 0 ? molesF[iCO2] / waterFrac * 55.5 : 0.0;
                double HCN = iHCN >= 0 ? molesF[iHCN] / waterFrac * 55.5 : 0.0;
                
                // With no solute above 1e-15, the solver is skipped and 7.0 is returned.
                if (H2S < 1e-15 && NH3 < 1e-15 && CO2 < 1e-15 && HCN < 1e-15) return 7.0;
                
                var solver = new SourWater.Thermodynamics.PHSolver(T);
                // The same 1.0 and 14.0 trailing arguments are passed at every PHSolver call in
                // this class. The result is boxed as the returned object.
                return solver.Solve(H2S, NH3, CO2, HCN, 1.0, 14.0);
            }
            catch
            {
                return 7.0;
            }
        }

        #endregion

        #region K-value and Fugacity Overrides

        /// <summary>
        /// Indicates that this property package should use K-value method 3
        /// (DW_CalcKvalue3 with amounts instead of mole fractions).
        /// </summary>
        public override bool ShouldUseKvalueMethod3 => true;

        /// <summary>
        /// Calculates K-values (vapor/liquid partition coefficients) for sour water compounds.
        /// Uses the Edwards Model with PH Solver for gas-phase partial pressures.
        /// </summary>
        public override double[] DW_CalcKvalue3(double[] Vnx, double[] Vny, double T, double P)
        {
            // Vnx and Vny are amounts, not fractions. Both are normalised here, and a zero total
            // leaves that array all zeros instead of dividing by zero.
            int n = Vnx.Length;
            double[] K = new double[n];

            // The compound order of phase 0 is assumed to match the order of Vnx. constProps[i]
            // describes the compound whose amount is Vnx[i].
            var constProps = new List<ICompoundConstantProperties>();
            foreach (var compound in CurrentMaterialStream.Phases[0].Compounds.Values)
                constProps.Add(compound.ConstantProperties);

            // For example, liquid amounts {0.98, 0.02} sum to 1.0 and stay {0.98, 0.02}. Amounts
            // {49, 1} become the same fractions.
            double sumLiq = 0;
            for (int i = 0; i < n; i++) sumLiq += Vnx[i];
            double[] xLiq = new double[n];
            if (sumLiq > 0) for (int i = 0; i < n; i++) xLiq[i] = Vnx[i] / sumLiq;

            double sumVap = 0;
            for (int i = 0; i < n; i++) sumVap += Vny[i];
            double[] yVap = new double[n];
            if (sumVap > 0) for (int i = 0; i < n; i++) yVap[i] = Vny[i] / sumVap;

            // Name lookup is the same as in GetArguments; an index of -1 means that compound is
            // absent.
            int iCO2 = -1, iH2S = -1, iNH3 = -1, iHCN = -1, iW = -1;
            for (int i = 0; i < n; i++)
            {
                string name = constProps[i].Name;
                if (name == "Carbon dioxide") iCO2 = i;
                else if (name == "Hydrogen sulfide") iH2S = i;
                else if (name == "Water") iW = i;
                else if (name == "Ammonia") iNH3 = i;
                else if (name == "Hydrogen cyanide") iHCN = i;
            }

            // A solute counts only when its normalised liquid fraction exceeds 1e-15.
            bool hasSolutes = (iH2S >= 0 && xLiq[iH2S] > 1e-15) ||
                              (iCO2 >= 0 && xLiq[iCO2] > 1e-15) ||
                              (iNH3 >= 0 && xLiq[iNH3] > 1e-15) ||
                              (iHCN >= 0 && xLiq[iHCN] > 1e-15);
            // Pure water, a stream without water, or a water fraction below 1e-10 skips the
            // Edwards model entirely. Every K then comes from the correlations.
            if (!hasSolutes || iW < 0 || xLiq[iW] < 1e-10)
                return CalcKvaluesFallback(xLiq, yVap, T, P, n, constProps);

            var result = CalcSourWaterEquilibrium(xLiq, T, n, constProps,
                                                   iH2S, iCO2, iNH3, iHCN, iW);

            // The fallback K set is always computed, so any solute whose Edwards-based K is
            // unusable can take the correlation value at the same index.
            var kFallback = CalcKvaluesFallback(xLiq, yVap, T, P, n, constProps);

            // A solute uses the Edwards partial pressure only when it is present above 1e-15 and
            // its partial pressure is positive. All other components keep the fallback K.
            for (int i = 0; i < n; i++)
            {
                if (i == iH2S && xLiq[i] > 1e-15 && result.P_H2S_Pa > 0)
                {
                    // K = P_i / (x_i * P). For example, P_H2S = 50000 Pa, x = 0.01 and P = 101325
                    // Pa give K ≈ 49.3. A zero, NaN or infinite result is replaced by the
                    // fallback.
                    K[i] = result.P_H2S_Pa / (xLiq[i] * P);
                    if (K[i] <= 0 || double.IsNaN(K[i]) || double.IsInfinity(K[i]))
                        K[i] = kFallback[i];
                }
                else if (i == iCO2 && xLiq[i] > 1e-15 && result.P_CO2_Pa > 0)
                {
                    K[i] = result.P_CO2_Pa / (xLiq[i] * P);
                    if (K[i] <= 0 || double.IsNaN(K[i]) || double.IsInfinity(K[i]))
                        K[i] = kFallback[i];
                }
                else if (i == iNH3 && xLiq[i] > 1e-15 && result.P_NH3_Pa > 0)
                {
                    K[i] = result.P_NH3_Pa / (xLiq[i] * P);
                    if (K[i] <= 0 || double.IsNaN(K[i]) || double.IsInfinity(K[i]))
                        K[i] = kFallback[i];
                }
                else if (i == iHCN && xLiq[i] > 1e-15 && result.P_HCN_Pa > 0)
                {
                    K[i] = result.P_HCN_Pa / (xLiq[i] * P);
                    if (K[i] <= 0 || double.IsNaN(K[i]) || double.IsInfinity(K[i]))
                        K[i] = kFallback[i];
                }
                else
                {
                    // This branch also covers water, other neutral compounds, ions and salts, and
                    // solutes whose Edwards partial pressure is not positive.
                    K[i] = kFallback[i];
                }
            }

            return K;
        }

        /// <summary>
        /// Calculates sour water equilibrium partial pressures using Edwards Model + PH Solver.
        /// Returns P_H2S, P_CO2, P_NH3, P_HCN in Pa.
        /// </summary>
        private EdwardsResult CalcSourWaterEquilibrium(
            double[] xLiq, double T, int n, List<ICompoundConstantProperties> constprops,
            int idxH2S, int idxCO2, int idxNH3, int idxHCN, int idxWater)
        {
            // The caller has already checked that xLiq[idxWater] is above 1e-10, so this division
            // is bounded. The n and constprops parameters are not read here.
            double waterFrac = xLiq[idxWater];
            double waterKg = 55.5;

            // This uses the same scaling as GetArguments, so pH and partial pressures are computed
            // from identical solute amounts.
            double m_H2S = idxH2S >= 0 ? xLiq[idxH2S] / waterFrac * waterKg : 0.0;
            double m_NH3 = idxNH3 >= 0 ? xLiq[idxNH3] / waterFrac * waterKg : 0.0;
            double m_CO2 = idxCO2 >= 0 ? xLiq[idxCO2] / waterFrac * waterKg : 0.0;
            double m_HCN = idxHCN >= 0 ? xLiq[idxHCN] / waterFrac * waterKg : 0.0;

            // The solver is built at the flash temperature T, not at the 298.15 used for the
            // package's stored model.
            var solver = new SourWater.Thermodynamics.PHSolver(T);
            double pH;
            try
            {
                pH = solver.Solve(m_H2S, m_NH3, m_CO2, m_HCN, 1.0, 14.0);
            }
            catch
            {
                // If the solver throws, equilibrium proceeds at pH 7.0 instead of aborting the
                // K-value or fugacity calculation.
                pH = 7.0;
            }

            // A fresh Edwards model at T turns the pH and the four amounts into the partial
            // pressures used as P_i in K = P_i / (x_i * P).
            var edwardsModel = new SourWater.Thermodynamics.EdwardsModel(T);
            var result = edwardsModel.Calculate(pH, m_H2S, m_NH3, m_CO2, m_HCN);

            return result;
        }

        /// <summary>
        /// Calculates K-values using vapor pressure and Henry's law correlations.
        /// </summary>
        private double[] CalcKvaluesFallback(
            double[] xLiq, double[] yVap, double T, double P, int n,
            List<ICompoundConstantProperties> constprops)
        {
            // Each K is chosen by compound class and by reduced temperature T / TC[i]:
            // supercritical compounds use Henry-type expressions, and subcritical ones use vapor
            // pressure over P.
            double[] K = new double[n];
            double[] TC = this.RET_VTC();
            for (int i = 0; i < n; i++)
            {
                if (constprops[i].IsIon || constprops[i].IsSalt)
                {
                    // A K of 1e-20 keeps ions and salts effectively in the liquid.
                    K[i] = 1.0e-20;
                }
                else if (T / TC[i] >= 1)
                {
                    if (constprops[i].Name == "Hydrogen sulfide")
                    {
                        // For H2S at or above its critical temperature, the exponential of this
                        // temperature correlation divided by P gives K. CO2 uses its own
                        // correlation below in the same way.
                        double lnK = 358.138 - 13236.8 / T - 55.0551 * System.Math.Log(T) + 0.059565 * T;
                        K[i] = System.Math.Exp(lnK) / P;
                    }
                    else if (constprops[i].Name == "Carbon dioxide")
                    {
                        double lnK = 170.7126 - 8477.711 / T - 21.95743 * System.Math.Log(T) + 0.005781 * T;
                        K[i] = System.Math.Exp(lnK) / P;
                    }
                    else
                    {
                        // Other supercritical compounds use the package's Henry constant looked up
                        // by component name, divided by P.
                        K[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
                    }
                }
                else
                {
                    // Below the critical temperature, K follows Raoult's law: vapor pressure over
                    // system pressure.
                    K[i] = this.AUX_PVAPi(i, T) / P;
                }
                // Any branch that produced a zero or negative K falls back to vapor pressure over
                // P, including the ion and salt case only if 1e-20 were ever not positive.
                if (K[i] <= 0) K[i] = this.AUX_PVAPi(i, T) / P;
            }
            return K;
        }

        /// <summary>
        /// Calculates fugacity coefficients. The liquid uses Edwards Model partial pressures
        /// where available, the vapor is ideal.
        /// </summary>
        public override double[] DW_CalcFugCoeff(Array Vx, double T, double P, State st)
        {
            // Vx is indexed 0..n inclusive, so n here is one less than the component count, and
            // every loop below runs to i <= n.
            int n = Vx.Length - 1;
            double[] fi = new double[n + 1];
            int i;
            double[] TC = this.RET_VTC();

            // The fugacity loops index constProps and TC in parallel with Vx, so all three must
            // share one compound order.
            var constProps = new List<ICompoundConstantProperties>();
            foreach (var compound in CurrentMaterialStream.Phases[0].Compounds.Values)
                constProps.Add(compound.ConstantProperties);

            if (st == State.Liquid)
            {
                // The liquid fractions are used as given, without renormalising, unlike
                // DW_CalcKvalue3.
                double[] xLiq = new double[n + 1];
                for (i = 0; i <= n; i++)
                    xLiq[i] = (double)Vx.GetValue(i);

                int iCO2 = -1, iH2S = -1, iNH3 = -1, iHCN = -1, iW = -1;
                for (i = 0; i <= n; i++)
                {
                    string name = constProps[i].Name;
                    if (name == "Carbon dioxide") iCO2 = i;
                    else if (name == "Hydrogen sulfide") iH2S = i;
                    else if (name == "Water") iW = i;
                    else if (name == "Ammonia") iNH3 = i;
                    else if (name == "Hydrogen cyanide") iHCN = i;
                }

                bool hasSolutes = (iH2S >= 0 && xLiq[iH2S] > 1e-15) ||
                                  (iCO2 >= 0 && xLiq[iCO2] > 1e-15) ||
                                  (iNH3 >= 0 && xLiq[iNH3] > 1e-15) ||
                                  (iHCN >= 0 && xLiq[iHCN] > 1e-15);

                SourWater.Thermodynamics.EdwardsResult swResult = null;
                // The Edwards result is attempted only under the same conditions DW_CalcKvalue3
                // uses. If it throws, swResult stays null and every component takes the
                // correlation branches.
                if (hasSolutes && iW >= 0 && xLiq[iW] > 1e-10)
                {
                    try
                    {
                        swResult = CalcSourWaterEquilibrium(xLiq, T, n + 1, constProps,
                                                           iH2S, iCO2, iNH3, iHCN, iW);
                    }
                    catch
                    {
                        // Fall through to standard correlations
                    }
                }

                // sum1 is the mass in kilograms of water and the two named amines per mole of
                // mixture, using Molar_Weight / 1000. sum2 is accumulated but not read afterwards.
                double sum1 = 0.0, sum2 = 0.0;
                double[] x1 = new double[n + 1];

                for (i = 0; i <= n; i++)
                {
                    if (constProps[i].Name == "Water" || constProps[i].Name == "Monoethanolamine" || constProps[i].Name == "Diethanolamine")
                    {
                        sum1 += ((double)Vx.GetValue(i) * constProps[i].Molar_Weight / 1000.0);
                    }
                    sum2 += (double)Vx.GetValue(i);
                }

                i = 0;
                do
                {
                    // x1 is moles per kilogram of those solvents. For example, sum1 = 0.0162 and x
                    // = 0.01 give 0.617. A zero sum1 divides by 1 instead.
                    x1[i] = ((double)Vx.GetValue(i) / (sum1 > 0.0 ? sum1 : 1));
                    i++;
                }
                while (i != n + 1);

                double[] g = RET_UnitaryVector();

                for (i = 0; i <= n; i++)
                {
                    // Ions and salts use x1 scaled by the unit vector g, not the Edwards or
                    // vapor-pressure routes.
                    if (constProps[i].IsIon)
                    {
                        fi[i] = x1[i] * g[i];
                    }
                    else if (constProps[i].IsSalt)
                    {
                        fi[i] = x1[i] * g[i];
                    }
                    else if (swResult != null && i == iH2S && xLiq[i] > 1e-15 && swResult.P_H2S_Pa > 0)
                    {
                        // The liquid fugacity coefficient is taken as P_i / (x_i * P), the same
                        // value DW_CalcKvalue3 uses as K. This is consistent with the unit vapor
                        // coefficients set below.
                        fi[i] = swResult.P_H2S_Pa / (xLiq[i] * P);
                        if (fi[i] <= 0 || double.IsNaN(fi[i]) || double.IsInfinity(fi[i]))
                        {
                            // An unusable H2S value falls back to the same correlation as
                            // CalcKvaluesFallback's supercritical H2S branch, without checking T /
                            // TC.
                            double lnK = 358.138 - 13236.8 / T - 55.0551 * System.Math.Log(T) + 0.059565 * T;
                            fi[i] = System.Math.Exp(lnK) / P;
                        }
                    }
                    else if (swResult != null && i == iCO2 && xLiq[i] > 1e-15 && swResult.P_CO2_Pa > 0)
                    {
                        fi[i] = swResult.P_CO2_Pa / (xLiq[i] * P);
                        if (fi[i] <= 0 || double.IsNaN(fi[i]) || double.IsInfinity(fi[i]))
                        {
                            double lnK = 170.7126 - 8477.711 / T - 21.95743 * System.Math.Log(T) + 0.005781 * T;
                            fi[i] = System.Math.Exp(lnK) / P;
                        }
                    }
                    else if (swResult != null && i == iNH3 && xLiq[i] > 1e-15 && swResult.P_NH3_Pa > 0)
                    {
                        fi[i] = swResult.P_NH3_Pa / (xLiq[i] * P);
                        if (fi[i] <= 0 || double.IsNaN(fi[i]) || double.IsInfinity(fi[i]))
                        {
                            // NH3 and HCN fall back to the Henry constant over P when their
                            // Edwards value is zero, NaN or infinite.
                            fi[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
                        }
                    }
                    else if (swResult != null && i == iHCN && xLiq[i] > 1e-15 && swResult.P_HCN_Pa > 0)
                    {
                        fi[i] = swResult.P_HCN_Pa / (xLiq[i] * P);
                        if (fi[i] <= 0 || double.IsNaN(fi[i]) || double.IsInfinity(fi[i]))
                        {
                            fi[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
                        }
                    }
                    else if (T / TC[i] >= 1)
                    {
                        if (constProps[i].Name == "Hydrogen sulfide")
                        {
                            double lnK = 358.138 - 13236.8 / T - 55.0551 * System.Math.Log(T) + 0.059565 * T;
                            fi[i] = System.Math.Exp(lnK) / P;
                        }
                        else if (constProps[i].Name == "Carbon dioxide")
                        {
                            double lnK = 170.7126 - 8477.711 / T - 21.95743 * System.Math.Log(T) + 0.005781 * T;
                            fi[i] = System.Math.Exp(lnK) / P;
                        }
                        else
                        {
                            fi[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
                        }
                    }
                    else
                    {
                        // A subcritical compound without an Edwards value uses g times vapor
                        // pressure over P, matching the Raoult branch of CalcKvaluesFallback.
                        fi[i] = (g[i] * this.AUX_PVAPi(i, T)) / P;
                    }
                }
            }
            else if (st == State.Vapor)
            {
                // The vapor is treated as ideal. Neutral compounds get 1.0, while ions and salts
                // get 1e10, which makes any liquid-over-vapor ratio for them very small.
                for (i = 0; i <= n; i++)
                {
                    if (constProps[i].IsIon)
                    {
                        fi[i] = 1e+10;
                    }
                    else if (constProps[i].IsSalt)
                    {
                        fi[i] = 1e+10;
                    }
                    else
                    {
                        // Every neutral compound, including water and the sour gases, is given a
                        // vapor fugacity coefficient of exactly 1.0.
                        fi[i] = 1.0;
                    }
                }
            }
            else if (st == State.Solid)
            {
                for (i = 0; i <= n; i++)
                {
                    // A zero TemperatureOfFusion would divide by zero in the formula below, so
                    // such compounds get 1.0.
                    if (constProps[i].TemperatureOfFusion != 0)
                    {
                        // The coefficient is exp(-ΔHf / (R/1000 · T) · (1 - T/Tf)). At T = Tf the
                        // exponent is zero and the coefficient is 1; below Tf it is less than 1.
                        fi[i] = System.Math.Exp(-constProps[i].EnthalpyOfFusionAtTf / (GasConstant / 1000 * T) * (1 - T / constProps[i].TemperatureOfFusion));
                    }
                    else
                    {
                        fi[i] = 1.0;
                    }
                }
            }

            return fi;
        }

        #endregion

        #region Phase Properties with Speciation

        /// <summary>
        /// Calculates phase properties for the given phase.
        /// Overrides base class to add pH computation and speciation-based corrections:
        /// - pH via SourWater.Thermodynamics.PHSolver
        /// - Jones-Dole viscosity correction using ion species from speciation
        /// - Riedel thermal conductivity correction using ion species from speciation
        /// </summary>
        public override void DW_CalcPhaseProps(Phase Phase)
        {
            // The base properties are computed first, because the corrections below scale the base
            // viscosity and thermal conductivity instead of replacing them.
            base.DW_CalcPhaseProps(Phase);

            if (Phase == Phase.Liquid1)
            {
                // Speciation runs only when the stream phase at index 3 has a molar fraction above
                // 1e-10, and its results are written to that same phase.
                if (CurrentMaterialStream.Phases[3].Properties.molarfraction.GetValueOrDefault() > 1e-10)
                {
                    double T = CurrentMaterialStream.Phases[0].Properties.temperature.GetValueOrDefault();
                    double[] xLiq = RET_VMOL(Phase.Liquid1);

                    // The temperature is taken from phase 0, while the mole fractions are from
                    // Liquid1.
                    var speciation = ComputeSpeciation(xLiq, T);

                    CurrentMaterialStream.Phases[3].Properties.pH = speciation.pH;
                    CurrentMaterialStream.Phases[3].Properties.ionicStrength = speciation.IonicStrength;

                    var ions = speciation.Ions;
                    if (ions != null && ions.Count > 0)
                    {
                        // A correction is skipped when the base value is zero or unset, so a
                        // missing property is never turned into a scaled zero.
                        double viscBase = CurrentMaterialStream.Phases[3].Properties.viscosity.GetValueOrDefault();
                        if (viscBase > 0)
                        {
                            // The corrected viscosity is the base viscosity times the ion
                            // correction factor. For example, a factor of 1.05 on 0.9 gives 0.945.
                            double viscCorrIon = WELNOLIO.Extensions.PropertyPackages.Electrolytes.Viscosity.JonesDoleViscosity.GetCorrectionFactor(ions, T);
                            CurrentMaterialStream.Phases[3].Properties.viscosity = viscBase * viscCorrIon;
                        }

                        double tcBase = CurrentMaterialStream.Phases[3].Properties.thermalConductivity.GetValueOrDefault();
                        if (tcBase > 0)
                        {
                            // The thermal-conductivity correction is applied in the same
                            // multiplicative way, using the Riedel factor for the same ion list.
                            double tcCorrIon = WELNOLIO.Extensions.PropertyPackages.Electrolytes.Viscosity.RiedelThermalConductivity.GetCorrectionFactor(ions, T);
                            CurrentMaterialStream.Phases[3].Properties.thermalConductivity = tcBase * tcCorrIon;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Computes speciation data for an aqueous phase at the given conditions.
        /// Returns pH, ionic strength, and a list of (Name, ShortName, Concentration, Charge)
        /// for the ionic species.
        /// </summary>
        private SpeciationResult ComputeSpeciation(double[] xLiq, double T)
        {
            // This default is returned unchanged when water is missing or every solute is
            // negligible. The caller then writes pH 7.0 and ionic strength 0, and the null ion
            // list skips both corrections.
            var result = new SpeciationResult { pH = 7.0, IonicStrength = 0.0, Ions = null };

            var constProps = new List<ICompoundConstantProperties>();
            foreach (var compound in CurrentMaterialStream.Phases[0].Compounds.Values)
                constProps.Add(compound.ConstantProperties);

            int n = xLiq.Length;
            int iCO2 = -1, iH2S = -1, iNH3 = -1, iHCN = -1, iW = -1;
            for (int i = 0; i < n; i++)
            {
                string name = constProps[i].Name;
                if (name == "Carbon dioxide") iCO2 = i;
                else if (name == "Hydrogen sulfide") iH2S = i;
                else if (name == "Water") iW = i;
                else if (name == "Ammonia") iNH3 = i;
                else if (name == "Hydrogen cyanide") iHCN = i;
            }

            // Like the other paths, speciation requires a water fraction of at least 1e-10.
            if (iW < 0 || xLiq[iW] < 1e-10)
                return result;

            double waterFrac = xLiq[iW];
            double waterKg = 55.5;

            double m_H2S = iH2S >= 0 ? xLiq[iH2S] / waterFrac * waterKg : 0.0;
            double m_NH3 = iNH3 >= 0 ? xLiq[iNH3] / waterFrac * waterKg : 0.0;
            double m_CO2 = iCO2 >= 0 ? xLiq[iCO2] / waterFrac * waterKg : 0.0;
            double m_HCN = iHCN >= 0 ? xLiq[iHCN] / waterFrac * waterKg : 0.0;

            // The solute amounts are scaled as in CalcSourWaterEquilibrium, so the pH here matches
            // the one behind the K-values at the same composition and temperature.
            if (m_H2S < 1e-15 && m_NH3 < 1e-15 && m_CO2 < 1e-15 && m_HCN < 1e-15)
                return result;

            double pH;
            try
            {
                var solver = new SourWater.Thermodynamics.PHSolver(T);
                // A solver exception falls back to pH 7.0, and speciation still proceeds at that
                // value.
                pH = solver.Solve(m_H2S, m_NH3, m_CO2, m_HCN, 1.0, 14.0);
            }
            catch
            {
                pH = 7.0;
            }

            result.pH = pH;

            // A single speciation model at this pH and T supplies the ion amounts for every solute
            // present.
            var speciationModel = new SpeciationModel(pH, T);

            // H+ and OH- from water autoionization
            double H = Math.Pow(10, -pH);
            // [OH-] = Kw / [H+]. For example, pH 9 gives [H+] = 1e-9, and with Kw = 1e-14 that
            // gives [OH-] = 1e-5.
            double Kw = SourWater.Thermodynamics.TemperatureCorrection.Kw(T);
            double OH = Kw / H;

            var ions = new List<(string, string, double, int)>();

            // H+ and OH- are always listed, so after the early returns the ion list is never
            // empty.
            ions.Add(("H+", "Hydrogen ion", H, 1));
            ions.Add(("OH-", "Hydroxide ion", OH, -1));

            // H2S species: HS- and S2-
            if (m_H2S > 1e-15)
            {
                // A solute's ions are added only when its amount exceeds 1e-15. Item2 and Item3 of
                // the returned tuple are taken as the singly and doubly charged forms.
                var h2sSpecies = speciationModel.H2S_Species(m_H2S);
                double HS = h2sSpecies.Item2;
                double S2 = h2sSpecies.Item3;
                ions.Add(("HS-", "Bisulfide ion", HS, -1));
                ions.Add(("S2-", "Sulfide ion", S2, -2));
            }

            // NH3 species: NH4+
            if (m_NH3 > 1e-15)
            {
                var nh3Species = speciationModel.NH3_Species(m_NH3);
                double NH4 = nh3Species.Item2;
                ions.Add(("NH4+", "Ammonium ion", NH4, 1));
            }

            // CO2 species: HCO3- and CO32-
            if (m_CO2 > 1e-15)
            {
                var co2Species = speciationModel.CO2_Species(m_CO2);
                double HCO3 = co2Species.Item2;
                double CO3 = co2Species.Item3;
                ions.Add(("HCO3-", "Bicarbonate ion", HCO3, -1));
                ions.Add(("CO32-", "Carbonate ion", CO3, -2));
            }

            // HCN species: ionized portion
            if (m_HCN > 1e-15)
            {
                var hcnSpecies = speciationModel.HCN_Species(m_HCN);
                double ionized = hcnSpecies.Item2;
                ions.Add(("CN-", "Cyanide ion", ionized, -1));
            }

            // Calculate ionic strength
            double ionicStrength = 0.0;
            // Ionic strength is I = 0.5 · Σ c · z². For example, HS- at 0.1 plus S2- at 0.01 give
            // 0.5 · (0.1 + 0.04) = 0.07, before H+ and OH- are added.
            foreach (var ion in ions)
            {
                double conc = ion.Item3;
                int charge = ion.Item4;
                ionicStrength += 0.5 * conc * charge * charge;
            }

            // The ion list and ionic strength are returned together, so the stored ionic strength
            // matches the ions used for the viscosity and conductivity factors.
            result.IonicStrength = ionicStrength;
            result.Ions = ions;
            return result;
        }

        #endregion

        /// <summary>
        /// Struct to hold speciation results for phase property corrections.
        /// </summary>
        private struct SpeciationResult
        {
            /// <summary>
            /// pH defaults to 7.0 on every path that skips the solver or catches its failure.
            /// </summary>
            public double pH;
            public double IonicStrength;
            /// <summary>
            /// This stays null when speciation was skipped. Callers must check it before use, as
            /// DW_CalcPhaseProps does.
            /// </summary>
            public List<(string Name, string ShortName, double Concentration, int Charge)> Ions;
        }
    }
}
