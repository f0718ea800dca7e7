using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.Streams;
using WELNOLIO.ExtensionMethods;
using Eto.Forms;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using System;
using System.Collections.Generic;
using System.Linq;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Equilibrium
{
    /// <summary>
    /// The PT flash is taken straight from the package's chemical-equilibrium result. PV and TV run
    /// the inherited nested-loop algorithm.
    /// </summary>
    public class ElectrolyteFlash : NestedLoopsSVLLE
    {
        BaseElectrolytePropertyPackage PropPack;

        public ElectrolyteFlash() : base()
        {
        }

        /// <summary>
        /// Flash calculation routine, using equilibrium constant approach.
        /// </summary>
        /// <param name="Vz">Mole fractions.</param>
        /// <param name="P">Pressure (Pa).</param>
        /// <param name="T">Temperature (K).</param>
        /// <param name="PP">Property Package.</param>
        /// <param name="ReuseKI">Reuse Ki (deactivated in this algorithm).</param>
        /// <param name="PrevKi">Previous Ki values (deactivated in this algorithm).</param>
        public override object Flash_PT(double[] Vz, double P, double T, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            // PP must be a BaseElectrolytePropertyPackage, or the cast throws.
            PropPack = (BaseElectrolytePropertyPackage)PP;

            var result = PropPack.CalculateChemicalEquilibria(T, P, Vz);
            // The result is stored before the convergence check, so a non-converged result is
            // still kept when the exception below is thrown.
            PropPack.LastEquilibriumResult = result;

            List<string> compnames = PropPack.RET_VNAMES().ToList();

            // n is the last index; every phase vector has Vz.Length entries.
            int n = Vz.Length - 1;

            double[] Vx, Vy, Ls;
            double Vs, Ss, Sl, Sv;

            Vx = new double[n + 1];
            Vy = new double[n + 1];
            Ls = new double[n + 1];

            if (result.Converged)
            {
                // aqueous liquid phase

                int idx;

                var aqspecies = result.Species.Values.Where((s) => s.Phase == EquilibriumSolver.Phase.Aqueous).OrderBy(s => s.Name).ToList();

                if (aqspecies.Any())
                {
                    foreach (var compound in aqspecies)
                    {
                        // Species names must equal compound names exactly (case-sensitive). An
                        // unmatched name gives −1, and the write below throws.
                        idx = compnames.IndexOf(compound.Name);
                        if (compound.Present)
                        {
                            Vx[idx] = compound.MoleFraction;
                        }
                        else
                        {
                            Vx[idx] = 0.0;
                        }
                    }
                }

                // vapour phase 

                var gasspecies = result.Species.Values.Where((s) => s.Phase == EquilibriumSolver.Phase.Gas).ToList();

                if (gasspecies.Any())
                {
                    foreach (var compound in gasspecies)
                    {
                        idx = compnames.IndexOf(compound.Name);
                        if (compound.Present)
                        {
                            Vy[idx] = compound.MoleFraction;
                        }
                        else
                        {
                            Vy[idx] = 0.0;
                        }
                    }
                }

                // solid phase

                var solspecies = result.Species.Values.Where((s) => s.Phase == EquilibriumSolver.Phase.Solid).ToList();

                if (solspecies.Any())
                {
                    foreach (var compound in solspecies)
                    {
                        idx = compnames.IndexOf(compound.Name);
                        if (compound.Present)
                        {
                            Ls[idx] = compound.MoleFraction;
                        }
                        else
                        {
                            Ls[idx] = 0.0;
                        }
                    }
                }

                // water id, molar amounts and total flows

                int waterid = -1;

                for (int i = 0; i < compnames.Count; i++)
                {
                    // Water is found by name, case-insensitively. If it is absent, waterid stays
                    // −1 and the scale below falls back to 1.
                    if (String.Equals(compnames[i], "Water", StringComparison.OrdinalIgnoreCase))
                    {
                        waterid = i;
                        break;
                    }
                }

                var waterMolecnt = waterid >= 0 && waterid < Vz.Length ? Vz[waterid] : 0.0;
                // Phase amounts are scaled by the feed water mass in kg. Example: Vz[water] = 0.9
                // gives tw = 0.0162135; no water, or ≤ 1e-15, gives 1.
                var tw = waterMolecnt > 1e-15 ? 0.018015 * waterMolecnt : 1.0;

                var aq1Moles = result.PhaseMoles.ContainsKey(EquilibriumSolver.Phase.Aqueous) ? result.PhaseMoles[EquilibriumSolver.Phase.Aqueous] : 0.0;
                var gas1Moles = result.PhaseMoles.ContainsKey(EquilibriumSolver.Phase.Gas) ? result.PhaseMoles[EquilibriumSolver.Phase.Gas] : 0.0;
                var sld1Moles = result.PhaseMoles.ContainsKey(EquilibriumSolver.Phase.Solid) ? result.PhaseMoles[EquilibriumSolver.Phase.Solid] : 0.0;

                Sl = aq1Moles * tw;
                Sv = gas1Moles * tw;
                Ss = sld1Moles * tw;

                Vs = Ss;

                // The second liquid is empty (0 and a null vector) and the iteration count is 0. K
                // values are Vy/Vx element by element.
                return new object[] { Sl, Sv, Vx, Vy, 0, 0.0, PP.RET_NullVector(), Vs, Ls, SIMDExtenders.DivideY(Vy, Vx), PP.RET_NullVector() };
            }
            else
            {
                // A non-converged result is already stored on the package at this point.
                throw new Exception("Equilibrium flash calculation did not converge.");
            }

        }


        public override object Flash_PV(double[] Vz, double P, double V, double Tref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            // Only the package reference is refreshed; the inherited algorithm does the flash.
            PropPack = (BaseElectrolytePropertyPackage)PP;

            return base.Flash_PV(Vz, P, V, Tref, PP, ReuseKI, PrevKi);

        }

        public override object Flash_TV(double[] Vz, double T, double V, double Pref, PropertyPackage PP, bool ReuseKI = false, double[] PrevKi = null)
        {
            PropPack = (BaseElectrolytePropertyPackage)PP;

            return base.Flash_TV(Vz, T, V, Pref, PP, ReuseKI, PrevKi);

        }
    }
}
