/*
 * Defines an activity-coefficient property package for the water–HCl system. The package installs
 * the Pitzer activity model and computes K-values and liquid fugacity coefficients from PitzerHCl
 * water activity, water saturation pressure and HCl partial pressure. Both calculations identify
 * water and HCl by exact compound name and derive the same capped molality b as the activity
 * model. Other compounds use auxiliary vapor-pressure or Henry's-law estimates, ions and salts are
 * held in the liquid, and the vapor and solid phases use simple fixed rules. Both constructors set
 * m_act, so the base class uses the Pitzer model for activity coefficients.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics;
using WELNOLIO.Thermodynamics.BaseClasses;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;
using WELNOLIO.Interfaces;
using WELNOLIO.ExtensionMethods;
using System.Linq;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.HCl;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages
{
    public class HClPropertyPackage : ActivityCoefficientPropertyPackage
    {
        private readonly HClPitzerActivityModel _pitzerModel = new HClPitzerActivityModel();

        public HClPropertyPackage(bool comode) : base(comode)
        {
            ComponentName = "H2O-HCl (Pitzer)";
            ComponentDescription = "Extended Pitzer electrolyte model for H2O-HCl, valid 0-16 mol/kg, 273-473 K.";
            // Replaces the base activity model with the single Pitzer instance this package owns.
            m_act = _pitzerModel;
        }

        public HClPropertyPackage() : base(false)
        {
            ComponentName = "H2O-HCl (Pitzer)";
            ComponentDescription = "Extended Pitzer electrolyte model for H2O-HCl, valid 0-16 mol/kg, 273-473 K.";
            m_act = _pitzerModel;
        }

        public override void RunPostMaterialStreamSetRoutine()
        {
            base.RunPostMaterialStreamSetRoutine();
        }

        public override object ReturnInstance(string typename)
        {
            // The typename argument is ignored; the result is always a new default
            // HClPropertyPackage.
            return new HClPropertyPackage();
        }

        public override List<XElement> SaveData()
        {
            // Saving throws unless the access level reported by Initialization is at least 2.
            if (WELNOLIO.Support.Initialization.GetAccessLevel() < 2)
                throw new Exception((string)$"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. Go to https://membership.example/upgrade to upgrade your membership and try again.");
            return base.SaveData();
        }

        public override PropertyPackage Clone()
        {
            // Clone calls base.SaveData directly, so it does not go through the access-level check
            // in the SaveData override.
            var xel = base.SaveData();
            var pp = (PropertyPackage)Activator.CreateInstance(this.GetType());
            pp.LoadData(xel);
            // The clone gets a new "PP-" plus GUID identifier so it does not share the source's
            // UniqueID.
            pp.UniqueID = "PP-" + Guid.NewGuid().ToString();
            return pp;
        }

        public override bool ShouldUseKvalueMethod3 => true;

        public override object GetArguments()
        {
            // The activity model reads this argument as a string array of compound names and falls
            // back to ideal values when it is not one.
            return RET_VNAMES();
        }

        public override bool CheckMissingInteractionParameters(double[] Vx)
        {
            // Always reports true, whatever the composition.
            return true;
        }

        public override double[] DW_CalcKvalue3(double[] Vnx, double[] Vny, double T, double P)
        {
            int n = Vnx.Length;
            double[] Kval = new double[n];

            var comps = new List<ICompoundConstantProperties>();

            // Precondition: the compounds of phase 0 must be in the same order as Vnx and no fewer
            // than it, because comps[i] is indexed alongside it.
            foreach (var c in CurrentMaterialStream.Phases[0].Compounds.Values)
                comps.Add(c.ConstantProperties);

            double sumVnx = 0;
            for (int i = 0; i < n; i++)
                sumVnx += Vnx[i];

            double[] x = new double[n];
            // If all amounts are zero, x stays all zeros, so b is 0 and water and HCl skip their
            // special branches.
            if (sumVnx > 0)
                for (int i = 0; i < n; i++)
                    x[i] = Vnx[i] / sumVnx;

            int iW = -1;
            int iHCl = -1;
            for (int i = 0; i < n; i++)
            {
                var idName = comps[i].Name;
                if (idName == "Water")
                    iW = i;
                else if (idName == "Hydrochloric acid" || idName == "Hydrogen chloride")
                    iHCl = i;
            }

            double b = 0;
            if (iW >= 0 && iHCl >= 0 && x[iW] > 1e-10 && x[iHCl] > 1e-15)
            {
                b = x[iHCl] / (x[iW] * 0.018015);
                b = Math.Min(b, 16.0);
            }

            double aw = 0, pw = 0, pHCl = 0;
            if (b > 1e-15)
            {
                aw = PitzerHCl.WaterActivity(b, T);
                double pWsat = PitzerHCl.WaterSatPressure(T);
                pw = aw * pWsat;
                pHCl = PitzerHCl.HClPartialPressure(b, T);
            }
            else
            {
                // Without HCl, pw is the pure water saturation pressure, so water's K becomes
                // Psat/(x_W·P).
                pw = PitzerHCl.WaterSatPressure(T);
            }

            double[] vtc = RET_VTC();

            for (int i = 0; i < n; i++)
            {
                if (i == iW && x[i] > 1e-15)
                {
                    // K = partial pressure / (x·P); with x_W = 0.9, pw = 3 kPa and P = 100 kPa
                    // this gives 0.0333.
                    Kval[i] = pw / (x[i] * P);
                    // A nonpositive, NaN or infinite result falls back to the auxiliary vapor
                    // pressure over P.
                    if (Kval[i] <= 0 || double.IsNaN(Kval[i]) || double.IsInfinity(Kval[i]))
                        Kval[i] = AUX_PVAPi(i, T) / P;
                }
                else if (i == iHCl && x[i] > 1e-15)
                {
                    Kval[i] = pHCl / (x[i] * P);
                    if (Kval[i] <= 0 || double.IsNaN(Kval[i]) || double.IsInfinity(Kval[i]))
                        Kval[i] = AUX_PVAPi(i, T) / P;
                }
                else if (comps[i].IsIon || comps[i].IsSalt)
                {
                    // A very small K keeps ions and salts in the liquid.
                    Kval[i] = 1e-20;
                }
                else
                {
                    // At or above the critical temperature a vapor pressure is not used, so the
                    // Henry's constant for the compound's name is used instead.
                    if (T / vtc[i] >= 1.0)
                        Kval[i] = AUX_KHenry(RET_VNAMES()[i], T) / P;
                    else
                        Kval[i] = AUX_PVAPi(i, T) / P;

                    // The Henry result gets a vapor-pressure fallback only when it is nonpositive,
                    // not when it is NaN.
                    if (Kval[i] <= 0)
                        Kval[i] = AUX_PVAPi(i, T) / P;
                }
            }

            return Kval;
        }

        public override double[] DW_CalcFugCoeff(Array Vx, double T, double P, State st)
        {
            // n is the last index, not the count, so the loops below run with <=.
            int n = Vx.Length - 1;
            double[] fugcoef = new double[n + 1];
            double[] vtc = this.RET_VTC();

            var comps = new List<ICompoundConstantProperties>();

            foreach (var c in CurrentMaterialStream.Phases[0].Compounds.Values)
                comps.Add(c.ConstantProperties);

            if (st == State.Liquid)
            {
                double[] x = new double[n + 1];
                for (int i = 0; i <= n; i++)
                    x[i] = (double)Vx.GetValue(i);

                int iW = -1;
                int iHCl = -1;
                for (int i = 0; i <= n; i++)
                {
                    var idName = comps[i].Name;
                    if (idName == "Water") iW = i;
                    else if (idName == "Hydrochloric acid" || idName == "Hydrogen chloride") iHCl = i;
                }

                double b = 0;
                if (iW >= 0 && iHCl >= 0 && x[iW] > 1e-10 && x[iHCl] > 1e-15)
                {
                    b = x[iHCl] / (x[iW] * 0.018015);
                    b = Math.Min(b, 16.0);
                }

                double aw = 0, pw = 0, pHCl = 0;
                if (b > 1e-15)
                {
                    aw = PitzerHCl.WaterActivity(b, T);
                    double pWsat = PitzerHCl.WaterSatPressure(T);
                    pw = aw * pWsat;
                    pHCl = PitzerHCl.HClPartialPressure(b, T);
                }
                else
                {
                    pw = PitzerHCl.WaterSatPressure(T);
                }

                for (int i = 0; i <= n; i++)
                {
                    if (i == iW && x[i] > 1e-15)
                    {
                        // Matches the K-value formula, so x·φ·P equals the water partial pressure
                        // from the Pitzer model.
                        fugcoef[i] = pw / (x[i] * P);
                        if (fugcoef[i] <= 0 || double.IsNaN(fugcoef[i]) || double.IsInfinity(fugcoef[i]))
                            fugcoef[i] = AUX_PVAPi(i, T) / P;
                    }
                    else if (i == iHCl && x[i] > 1e-15)
                    {
                        fugcoef[i] = pHCl / (x[i] * P);
                        if (fugcoef[i] <= 0 || double.IsNaN(fugcoef[i]) || double.IsInfinity(fugcoef[i]))
                            fugcoef[i] = AUX_PVAPi(i, T) / P;
                    }
                    else if (comps[i].IsIon || comps[i].IsSalt)
                    {
                        // Ions and salts get the same near-zero value as in DW_CalcKvalue3.
                        fugcoef[i] = 1e-20;
                    }
                    else
                    {
                        if (T / vtc[i] >= 1.0)
                            fugcoef[i] = AUX_KHenry(this.RET_VNAMES()[i], T) / P;
                        else
                            fugcoef[i] = AUX_PVAPi(i, T) / P;

                        if (fugcoef[i] <= 0)
                            fugcoef[i] = AUX_PVAPi(i, T) / P;
                    }
                }
            }
            else if (st == State.Vapor)
            {
                for (int i = 0; i <= n; i++)
                {
                    // In the vapor, ions and salts get 1e10 and all other compounds 1.0, which
                    // makes the vapor ideal for neutral species.
                    if (comps[i].IsIon)
                        fugcoef[i] = 1.0E+10;
                    else if (comps[i].IsSalt)
                        fugcoef[i] = 1.0E+10;
                    else
                        fugcoef[i] = 1.0;
                }
            }
            else if (st == State.Solid)
            {
                for (int i = 0; i <= n; i++)
                {
                    // Compounds with no fusion temperature get 1.0 and avoid the division by zero.
                    if (comps[i].TemperatureOfFusion != 0.0)
                    {
                        // At T equal to TemperatureOfFusion the exponent is 0 and the result is 1;
                        // below it, a positive enthalpy of fusion gives a value under 1.
                        fugcoef[i] = Math.Exp((-comps[i].EnthalpyOfFusionAtTf / (0.00831447 * T) * (1 - T / comps[i].TemperatureOfFusion)));
                    }
                    else
                        fugcoef[i] = 1.0;
                }
            }

            // For any state other than liquid, vapor or solid, the array is returned still all
            // zeros.
            return fugcoef;
        }
    }
}
