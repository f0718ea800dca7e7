/*
 * Sizes a two-phase separator vessel in both vertical and horizontal form from liquid and vapor
 * densities and flows, then estimates a weight from the two results. Inputs come either from
 * CalculateFromVessel, which reads the first inlet stream's phase properties, or from the
 * properties set directly before CalculateFromProperties. Both paths then run SizeVertical and
 * SizeHorizontal, which write DV/AV and DH/AH. EstimateWeight only reads those four outputs, so it
 * needs one of the Calculate methods to have run first. Exceptions in these steps are swallowed,
 * and any outputs not yet written keep their earlier values.
 */
using System;
using WELNOLIO.Interfaces;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation
{
    public class VesselSizer
    {
        public double RhoL { get; set; }
        public double RhoV { get; set; }
        public double QL { get; set; }
        public double QV { get; set; }
        public double WL { get; set; }
        public double WV { get; set; }
        public double RhoE { get; set; }
        public double QE { get; set; }

        /// <summary>
        /// RLD multiplies the diameter to give the height or length in both orientations. Surge
        /// scales both flows before sizing, VGI is the percentage of u used as the design velocity,
        /// and TR enters the horizontal liquid hold-up together with a factor of 60.
        /// </summary>
        public double RLD { get; set; } = 3.0;
        public double C { get; set; } = 80.0;
        public double VMax { get; set; } = 2.0;
        public double TR { get; set; } = 5.0;
        public double K { get; set; } = 0.0692;
        public double Surge { get; set; } = 1.2;
        public double VGI { get; set; } = 90.0;

        /// <summary>
        /// DV and AV come from SizeVertical; DH and AH come from SizeHorizontal.
        /// </summary>
        public double DV { get; private set; }
        public double AV { get; private set; }
        public double DH { get; private set; }
        public double AH { get; private set; }

        public void CalculateFromVessel(ISimulationObject vessel)
        {
            try
            {
                var fs = vessel.GetFlowsheet();
                var inputConns = vessel.GraphicObject.InputConnectors;
                // An unattached first inlet returns before any input is changed. A vessel with no
                // input connectors throws here, and the catch below swallows it.
                if (!inputConns[0].IsAttached) return;
                var ms = (IMaterialStream)fs.SimulationObjects[inputConns[0].AttachedConnector.AttachedFrom.Name];

                // Phases[1] feeds the liquid-side values, Phases[2] the vapor side and Phases[0]
                // the overall RhoE and QE. Unset properties become 0.
                RhoL = ms.Phases[1].Properties.density.GetValueOrDefault();
                RhoV = ms.Phases[2].Properties.density.GetValueOrDefault();
                QL = ms.Phases[1].Properties.volumetric_flow.GetValueOrDefault();
                QV = ms.Phases[2].Properties.volumetric_flow.GetValueOrDefault();
                WL = ms.Phases[1].Properties.massflow.GetValueOrDefault();
                WV = ms.Phases[2].Properties.massflow.GetValueOrDefault();
                RhoE = ms.Phases[0].Properties.density.GetValueOrDefault();
                QE = ms.Phases[0].Properties.volumetric_flow.GetValueOrDefault();

                SizeVertical();
                SizeHorizontal();
            }
            catch { /* ignore */ }
        }

        public void CalculateFromProperties()
        {
            // Volumetric flows are derived from mass flows, with a 1e-10 floor in place of zero
            // density. RhoE is mass-weighted: RhoL=1000, WL=2, RhoV=10, WV=1 gives (2000 + 10) / 3
            // = 670.
            QL = WL / Math.Max(RhoL, 1e-10);
            QV = WV / Math.Max(RhoV, 1e-10);
            RhoE = (RhoL * WL + RhoV * WV) / Math.Max(WL + WV, 1e-10);
            QE = QL + QV;
            SizeVertical();
            SizeHorizontal();
        }

        public double EstimateWeight()
        {
            // The wall is taken as D − 0.005 inside diameter. Sc is a cylindrical shell of length
            // L, and Sh is a spherical shell with outer diameter D and inner diameter e. For D=1
            // and L=3, Sc ≈ 0.0235, Sh ≈ 0.0078, and the weight is ≈ 247. A NaN result returns 0.
            double D = (DV + DH) / 2;
            double e = D - 0.005;
            double L = (AH + AV) / 2;
            double Sc = Math.PI * (D * D - e * e) * L / 4;
            double Sh = 4.0 / 3.0 * Math.PI * (Math.Pow(D / 2, 3) - Math.Pow(e / 2, 3));
            double w = (Sc + Sh) * 7890;
            return double.IsNaN(w) ? 0 : w;
        }

        private void SizeVertical()
        {
            try
            {
                // The diameter comes from the area needed to pass the surge-scaled vapor flow at
                // VGI% of u. With K=0.0692, RhoL=1000, RhoV=10 and QV=1, u ≈ 0.689, Vc ≈ 0.620, Ac
                // ≈ 1.94, Dc ≈ 1.57 and Hc ≈ 4.71.
                double QVs = QV * Surge;

                double RhoV_local = RhoV;
                double RhoL_local = RhoL;
                double u = K * Math.Pow((RhoL_local - RhoV_local) / Math.Max(RhoV_local, 1e-10), 0.5);
                double Vc = (VGI / 100.0) * u;
                double Ac = QVs / Math.Max(Vc, 1e-10);
                double Dc = Math.Pow(4 * Ac / Math.PI, 0.5);
                double Hc = RLD * Dc;
                DV = Dc;
                AV = Hc;
            }
            catch { }
        }

        private void SizeHorizontal()
        {
            try
            {
                double QVs = QV * Surge;
                double QLs = QL * Surge;
                double RhoV_local = RhoV;
                double RhoL_local = RhoL;
                double u = K * Math.Pow((RhoL_local - RhoV_local) / Math.Max(RhoV_local, 1e-10), 0.5);
                double Vc = (VGI / 100.0) * u;
                double g = 0.01;
                double Dh = 0;
                double e = 0;
                double ah;

                // ah is the fraction of a circle's area under a chord at fractional depth g. The
                // loop raises g in steps of 0.0001 until the vapor-limited diameter e and the
                // liquid-limited diameter Dh agree within 0.0001. If they never agree before g
                // reaches 0.5, the last values are used.
                do
                {
                    ah = (1 / Math.PI) * Math.Acos(1 - 2 * g) - (2 / Math.PI) * (1 - 2 * g) * Math.Pow(g * (1 - g), 0.5);
                    e = Math.Pow((4 / Math.PI * QVs / Math.Max(Vc, 1e-10)), 0.5) * Math.Pow(g / Math.Max(ah, 1e-10) / RLD, 0.5);
                    Dh = Math.Pow((4 / (Math.PI * RLD)) * QLs * TR * 60 / Math.Max(1.0 - ah, 1e-10), 1.0 / 3.0);
                    g += 0.0001;
                } while (Math.Abs(e - Dh) >= 0.0001 && g < 0.5);

                // wLtemp is the required liquid volume, QLs × TR × 60. wL is computed before Dh
                // grows by 0.1%, so the loop exits with Dh one step larger than the diameter whose
                // volume first reached wLtemp.
                double wLtemp = (QLs * TR) / (1.0 / 60);
                double wL = (1.0 - ah) * Math.PI * Math.Pow(Dh, 3) / 4 * RLD;

                if (wL < wLtemp)
                {
                    while (wL < wLtemp && Math.Abs(wL - wLtemp) >= 0.001)
                    {
                        wL = (1.0 - ah) * Math.PI * Math.Pow(Dh, 3) / 4 * RLD;
                        Dh *= 1.001;
                    }
                }

                // The larger of the vapor-limited and liquid-limited diameters governs, and the
                // length follows from RLD.
                double Dht = Math.Max(Dh, e);
                DH = Dht;
                AH = RLD * Dht;
            }
            catch { }
        }
    }
}
