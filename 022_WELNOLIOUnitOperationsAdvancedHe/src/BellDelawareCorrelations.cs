using System;
using System.Collections.Generic;
using System.Linq;

using static System.Math;

namespace WELNOLIO.UnitOperations.AdvancedHeatExchanger
{
    /// <summary>
    /// Implements Bell-Delaware shell-side correlations per Serth & Lestina, 
    /// "Process Heat Transfer: Principles, Applications and Rules of Thumb", 2nd Ed.
    /// </summary>
    public static class BellDelawareCorrelations
    {
        /// <summary>
        /// Computes derived geometry quantities from the STHX properties.
        /// </summary>
        public static DerivedGeometry ComputeDerivedGeometry(STHXPropertiesAdvanced props, int nIncrements)
        {
            var geo = new DerivedGeometry();

            // Diameters, pitch and clearances are stored in millimetres and divided by 1000 here;
            // baffle spacings and tube length are already in metres and are used as they are.
            double Ds = props.Shell_Di / 1000.0;       // shell ID, m
            double De = props.Tube_De / 1000.0;        // tube OD, m
            double Pt = props.Tube_Pitch / 1000.0;     // tube pitch, m
            // With the defaults, a 500 mm shell and 3.2 mm clearance give Dotl = 0.4968 m, and
            // Dctl = 0.4968 - 0.0254 = 0.4714 m.
            double Dotl = Ds - props.Shell_BaffleDiametralClearance / 1000.0; // OTL diameter
            double Btc = props.Tube_BaffleClearance / 1000.0;                  // tube-to-baffle clearance, m
            double Sb = props.Shell_BaffleSpacing;                             // baffle spacing, m
            double SbIn = props.EffectiveBaffleSpacingIn;
            double SbOut = props.EffectiveBaffleSpacingOut;
            double Ltube = props.Tube_Length;                                   // tube length, m
            double Bcut = props.Shell_BaffleCut / 100.0;                       // baffle cut as fraction
            int Ntubes = props.Tube_NumberPerShell;

            // Diameter between tube limits
            geo.Dotl = Dotl;

            // Tube bundle limits diameter (Dctl)
            geo.Dctl = Dotl - De; // approximation: one tube diameter less than OTL

            // Number of baffles
            if (Sb > 0)
            {
                // Tube length minus the inlet and outlet spacings, over the central spacing, plus
                // one. Example: 4.88 m tube with all spacings 0.25 m gives floor(17.52) + 1 = 18.
                // Nb stays 0 when Sb is not positive.
                geo.Nb = (int)Math.Floor((Ltube - SbIn - SbOut) / Sb) + 1;
                // End spacings longer than the tube make the floor negative; the count is clamped
                // to zero.
                if (geo.Nb < 0) geo.Nb = 0;
            }

            // Bundle crossflow area (Serth Eq 7.11)
            double Pn;
            // Only the rotated square layout widens the pitch by sqrt(2) here; every other layout
            // uses the pitch itself.
            switch (props.Tube_Layout)
            {
                case TubeLayoutEnum.RotatedTriangular60:
                    Pn = Pt;
                    break;
                case TubeLayoutEnum.RotatedSquare45:
                    Pn = Pt * Sqrt(2.0);
                    break;
                default:
                    Pn = Pt;
                    break;
            }
            // Sm scales with Sb, so a zero baffle spacing gives zero and the 0.001 floor takes
            // over; the floor keeps later divisions by Sm finite.
            geo.Sm = Sb * (Ds - geo.Dotl + geo.Dctl * (Pn - De) / Pn);
            if (geo.Sm <= 0)
                geo.Sm = 0.001;

            // Effective flow pitch (for single-segmental baffles only across flow)
            double flowPitch = GetFlowPitch(Pt, props.Tube_Layout);
            // Rows between the baffle tips: the central fraction (1 - 2*cut) of Dctl over the row
            // spacing. Example: 25% cut, Dctl 0.4714 m, triangular 31.75 mm pitch (27.50 mm row
            // spacing) gives floor(8.57) = 8. At least one row is kept so Ncl can divide.
            geo.Ncl = (int)Math.Floor(geo.Dctl * (1.0 - 2.0 * Bcut) / flowPitch);
            if (geo.Ncl < 1) geo.Ncl = 1;

            // Window geometry (Serth Eq 7.20, 7.21)
            double H_frac = 1.0 - 2.0 * Bcut;
            double cosTheta = Ds * H_frac / geo.Dctl;
            // Ds exceeds Dctl, so small cuts push the ratio above 1; the clamp gives theta = 0
            // there instead of NaN from Acos.
            cosTheta = Max(-1.0, Min(1.0, cosTheta));
            double theta = 2.0 * Acos(cosTheta); // radians

            // Fraction of the Dctl circle in one window, (theta - sin theta) / (2 pi). Example:
            // 25% cut with the default geometry gives theta about 2.024 rad, fraction about 0.179
            // and Fc about 0.642.
            double seginner = theta / (2 * PI) - Sin(theta) / (2 * PI);
            geo.Fc = 1.0 - 2.0 * seginner;
            if (geo.Fc < 0.1) geo.Fc = 0.1;
            if (geo.Fc > 1.0) geo.Fc = 1.0;

            // Uses the same window fraction as Fc; 100 tubes at 0.179 gives 17.
            geo.NtubesWindow = (int)Math.Floor(Ntubes * seginner);
            if (geo.NtubesWindow < 0) geo.NtubesWindow = 0;

            // Window rows: 80% of the cut height over the row spacing, at least 1. Example: 0.8 *
            // 0.25 * 0.5 m / 0.0275 m = 3.64, floored to 3.
            geo.Ntw = (int)Math.Floor(0.8 * Bcut * Ds / flowPitch);
            if (geo.Ntw < 1) geo.Ntw = 1;

            // Bypass and leakage areas
            geo.Asb = (PI * Ds * (props.Shell_BaffleDiametralClearance / 1000.0 / 2.0) * (1.0 - Bcut));
            if (geo.Asb < 0) geo.Asb = 0;

            // Annulus around each tube, counted only for tubes outside one window (1 - seginner).
            geo.Atb = (PI / 4.0 * (Pow((De + Btc), 2.0) - Pow(De, 2.0)) * Ntubes * (1.0 - seginner));
            if (geo.Atb < 0) geo.Atb = 0;

            // Window area
            double cosTheta2 = 1.0 - 2.0 * Bcut;
            // This segment uses the full shell diameter, not Dctl; the clamp keeps Acos defined
            // for cuts outside 0 to 100%.
            cosTheta2 = Max(-1.0, Min(1.0, cosTheta2));
            double theta2 = 2.0 * Acos(cosTheta2);
            double Aseg_outer = (PI / 4.0) * Ds * Ds * (theta2 / (2 * PI) - Sin(theta2) / (2 * PI));
            double Aseg_inner = geo.NtubesWindow * PI / 4.0 * De * De;
            // Free window area is the shell segment minus the tube cross-sections inside it. The
            // 0.001 floor keeps Aw positive for the square root in the window pressure drop.
            geo.Aw = Aseg_outer - Aseg_inner;
            if (geo.Aw <= 0) geo.Aw = 0.001;

            // Fsbp
            geo.Fsbp = (Ds - geo.Dotl) * Sb / geo.Sm;
            // Fsbp is kept within 0 to 1 because it feeds the Jb exponent.
            geo.Fsbp = Max(0.0, Min(1.0, geo.Fsbp));

            // Total heat transfer area
            geo.AreaTotal = Ntubes * PI * De * Ltube;
            // nIncrements must be positive; zero gives an infinite area and a negative count gives
            // a negative area.
            geo.AreaPerIncrement = geo.AreaTotal / nIncrements;

            return geo;
        }

        /// <summary>
        /// Row spacing in the flow direction for each layout; unknown layouts fall back to the
        /// pitch.
        /// </summary>
        public static double GetFlowPitch(double Pt, TubeLayoutEnum layout)
        {
            switch (layout)
            {
                case TubeLayoutEnum.Triangular30:
                    return Pt * Sqrt(3.0) / 2.0; // tube center-to-center distance across flow
                case TubeLayoutEnum.Square90:
                    return Pt;
                case TubeLayoutEnum.RotatedTriangular60:
                    return Pt / 2.0;
                case TubeLayoutEnum.RotatedSquare45:
                    return Pt * Sqrt(2.0) / 2.0;
                default:
                    return Pt;
            }
        }

        /// <summary>
        /// Computes all 5 J-factors and the product per Serth & Lestina.
        /// </summary>
        public static JFactors ComputeJFactors(STHXPropertiesAdvanced props, DerivedGeometry geo, double Re_s)
        {
            var jf = new JFactors();

            jf.Jc = ComputeJc(geo);
            jf.Jl = ComputeJl(geo);
            jf.Jb = ComputeJb(geo, props.Shell_SealingStrips, Re_s);
            jf.Js = ComputeJs(geo, props);
            jf.Jr = ComputeJr(Re_s, geo.Ncl);

            return jf;
        }

        /// <summary>
        /// Jc = 0.55 + 0.72 * Fc (Serth Eq 7.12)
        /// </summary>
        private static double ComputeJc(DerivedGeometry geo)
        {
            return 0.55 + 0.72 * geo.Fc;
        }

        /// <summary>
        /// Jl — Leakage correction (Serth Eq 7.13-7.14)
        /// </summary>
        private static double ComputeJl(DerivedGeometry geo)
        {
            // The 1e-30 terms keep both ratios finite when all areas are zero; then r_lm = r_s = 0
            // and Jl = 1 before the clamp.
            double r_lm = geo.Asb / (geo.Asb + geo.Atb + 1e-30); // ratio of leakage to total leakage
            double r_s = (geo.Asb + geo.Atb) / (geo.Sm + 1e-30); // ratio of leakage to crossflow area

            double Jl = 0.44 * (1.0 - r_lm) + (1.0 - 0.44 * (1.0 - r_lm)) * Exp(-2.2 * r_s);
            // Jl is kept within 0.2 to 1.
            return Max(0.2, Min(1.0, Jl));
        }

        /// <summary>
        /// Jb — Bypass correction (Serth Eq 7.15-7.16)
        /// Nss = number of sealing strips (each pair)
        /// </summary>
        private static double ComputeJb(DerivedGeometry geo, int Nss, double Re_s)
        {
            double Cbh = (Re_s < 100) ? 1.35 : 1.25;
            // The ratio is capped at 1, which makes the exponent zero and Jb = 1. Example: Nss =
            // 1, Ncl = 8 gives 0.25.
            double r_ss = (geo.Ncl > 0) ? Min(1.0, 2.0 * Nss / geo.Ncl) : 0.0;

            double Jb = Exp(-Cbh * geo.Fsbp * (1.0 - Pow(r_ss, 1.0 / 3.0)));
            // Jb is kept within 0.5 to 1.
            return Max(0.5, Min(1.0, Jb));
        }

        /// <summary>
        /// Js — Unequal end baffle spacing correction (Serth Eq 7.17-7.18)
        /// </summary>
        private static double ComputeJs(DerivedGeometry geo, STHXPropertiesAdvanced props)
        {
            if (geo.Nb < 1) return 1.0;

            double Sb = props.Shell_BaffleSpacing;
            double SbIn = props.EffectiveBaffleSpacingIn;
            double SbOut = props.EffectiveBaffleSpacingOut;

            // Equal spacings give numer = denom = Nb + 1, so Js = 1.
            double numer = geo.Nb - 1.0 + Pow(SbIn / Sb, 0.4) + Pow(SbOut / Sb, 0.4);
            double denom = geo.Nb - 1.0 + SbIn / Sb + SbOut / Sb;

            if (denom < 1e-10) return 1.0;

            double Js = numer / denom;
            return Max(0.5, Min(1.0, Js));
        }

        /// <summary>
        /// Jr — Laminar flow adverse temperature gradient correction (Serth Eq 7.19)
        /// </summary>
        private static double ComputeJr(double Re_s, int Ncl)
        {
            if (Re_s >= 100) return 1.0; // only applies in laminar region

            // Example: Ncl = 8 gives (10/8)^0.18, about 1.04, then capped to 1. Only Ncl above 10
            // drops Jr below 1.
            double Jr = (Ncl > 0) ? Pow(10.0 / Ncl, 0.18) : 1.0;

            // Additional correction for Re_s < 20 per Serth Figure 7.2
            if (Re_s < 20)
                Jr = Max(Jr, 0.4);

            return Min(Jr, 1.0);
        }

        /// <summary>
        /// Ideal tube bank heat transfer coefficient for crossflow (Serth Eq 7.3).
        /// </summary>
        public static double ComputeIdealCrossFlowCoeff(double Re_s, double Pr_s, double cp_s, double Gs,
            double mu_w, double mu_bulk, TubeLayoutEnum layout, double pitchRatio)
        {
            // Floors keep the powers defined and the Re band lookup in range.
            Re_s = Max(Re_s, 1.0);
            Pr_s = Max(Pr_s, 0.1);

            // Coefficients per Serth Appendix B Table B.1
            double C1, C2, C3, C4;
            GetJFactorConstants(Re_s, layout, out C1, out C2, out C3, out C4);

            // At a pitch ratio of 1.33 the pitch term is 1 whatever the exponent. The default
            // TubePitchRatio is 31.75 / 25.4 = 1.25. pitchRatio must be nonzero.
            double exp2 = C3 / (1.0 + 0.14 * Pow(Re_s, C4));
            double jh = C1 * Pow(1.33 / pitchRatio, exp2) * Pow(Re_s, C2);
            double correction = (mu_w > 0 && mu_bulk > 0) ? Pow(mu_bulk / mu_w, 0.14) : 1.0;

            // Colburn form h = jH * cp * G / Pr^(2/3); the viscosity factor applies only when both
            // viscosities are positive.
            double ho = jh * cp_s * Gs / Pow(Pr_s, 2.0 / 3.0) * correction;
            return Max(ho, 1.0);
        }

        /// <summary>
        /// Returns Colburn j-factor constants per Serth Appendix B Table B.1.
        /// j_H = C1 * (1.33/PT)^[C3/(1+0.14*Re^C4)] * Re^C2  (Eq. 7.3)
        /// </summary>
        private static void GetJFactorConstants(double Re, TubeLayoutEnum layout,
            out double C1, out double C2, out double C3, out double C4)
        {
            // Band limits are strict, so Re exactly 1000 uses the 100 to 1000 constants. Rotated
            // square and the default branch have no separate 10 to 100 band.
            switch (layout)
            {
                case TubeLayoutEnum.Triangular30:
                    C3 = 1.45; C4 = 0.519;
                    if (Re > 1000)      { C1 = 0.321;  C2 = -0.388; }
                    else if (Re > 100)  { C1 = 0.593;  C2 = -0.477; }
                    else if (Re > 10)   { C1 = 1.360;  C2 = -0.657; }
                    else                { C1 = 1.400;  C2 = -0.667; }
                    break;

                case TubeLayoutEnum.Square90:
                    C3 = 1.187; C4 = 0.370;
                    if (Re > 1000)      { C1 = 0.370;  C2 = -0.396; }
                    else if (Re > 100)  { C1 = 0.730;  C2 = -0.500; }
                    else if (Re > 10)   { C1 = 0.590;  C2 = -0.455; }
                    else                { C1 = 1.550;  C2 = -0.667; }
                    break;

                case TubeLayoutEnum.RotatedSquare45:
                    C3 = 1.93; C4 = 0.500;
                    if (Re > 1000)      { C1 = 0.370;  C2 = -0.396; }
                    else if (Re > 100)  { C1 = 0.498;  C2 = -0.456; }
                    else                { C1 = 1.550;  C2 = -0.667; }
                    break;

                default: // Rotated triangular (same as normal triangular per Serth Fig 7.9)
                    C3 = 1.45; C4 = 0.519;
                    if (Re > 1000)      { C1 = 0.350;  C2 = -0.395; }
                    else if (Re > 100)  { C1 = 0.550;  C2 = -0.460; }
                    else                { C1 = 1.400;  C2 = -0.667; }
                    break;
            }
        }

        /// <summary>
        /// Shell-side friction factor: f_s = a1 * Re^(a2)  (Serth Eq 7.7-7.8, #4)
        /// </summary>
        public static double ComputeShellFrictionFactor(double Re_s, TubeLayoutEnum layout)
        {
            Re_s = Max(Re_s, 1.0);
            double a1, a2;

            switch (layout)
            {
                case TubeLayoutEnum.Triangular30:
                    if (Re_s > 1000)      { a1 = 0.372;  a2 = -0.123; }
                    else if (Re_s > 100)  { a1 = 7.0;    a2 = -0.500; }
                    else                  { a1 = 48.0;   a2 = -1.0; }
                    break;

                case TubeLayoutEnum.Square90:
                    if (Re_s > 1000)      { a1 = 0.391;  a2 = -0.148; }
                    else if (Re_s > 100)  { a1 = 6.09;   a2 = -0.478; }
                    else                  { a1 = 48.0;   a2 = -1.0; }
                    break;

                default: // RotatedTriangular and RotatedSquare
                    if (Re_s > 1000)      { a1 = 0.38;   a2 = -0.13; }
                    else if (Re_s > 100)  { a1 = 6.5;    a2 = -0.49; }
                    else                  { a1 = 48.0;   a2 = -1.0; }
                    break;
            }

            // Example: triangular at Re 5000 gives 0.372 * 5000^-0.123, about 0.130.
            return a1 * Pow(Re_s, a2);
        }

        /// <summary>
        /// Shell-side pressure drop per Serth & Lestina (Eq 7.21-7.28) with nozzle losses.
        /// </summary>
        public static double ComputeShellPressureDrop(
            double Gs,          // mass flux in crossflow, kg/h/m²
            double rho,         // shell-side fluid density, kg/m³
            double Re_s,        // shell-side Reynolds number
            DerivedGeometry geo,
            STHXPropertiesAdvanced props,
            JFactors jf)
        {
            rho = Max(rho, 0.01);

            // 1. Tube bank pressure drop (Eq 7.21-7.23)
            double fs = ComputeShellFrictionFactor(Re_s, props.Tube_Layout);
            // Loss across one crossflow section of Ncl rows.
            double dP_tb = 2.0 * fs * geo.Ncl * Gs * Gs / rho; // Pa

            double Jl = jf.Jl;
            double Jb = jf.Jb;
            double dP_tb_corr;
            // Counts Nb - 1 inner crossflow sections, so one or no baffle gives no crossflow term.
            if (geo.Nb > 1)
                dP_tb_corr = (geo.Nb - 1) * dP_tb * Jl * Jb;
            else
                dP_tb_corr = 0.0;

            // 2. Window pressure drop (Eq 7.24)
            double G_w = Gs * geo.Sm; // mass flow through crossflow area
            // Divides by the geometric mean of Sm and Aw; both are floored at 0.001, so the root
            // is positive.
            double u_w = G_w / (Sqrt(geo.Sm * geo.Aw) + 1e-30);
            // Charged once per baffle, with 2 + 0.6 * Ntw velocity heads.
            double dP_w = geo.Nb * (2.0 + 0.6 * geo.Ntw) * u_w * u_w / (2.0 * rho) * Jl;

            // 3. End zone losses (Eq 7.25-7.26)
            double Ds = props.Shell_Di / 1000.0;
            // Ncw is recomputed from shell ID and cut with the same 0.8 factor as Ntw, at least 1.
            double Pt_flow = GetFlowPitch(props.Tube_Pitch / 1000.0, props.Tube_Layout);
            int Ncw = Max(1, (int)Math.Floor(0.8 * (props.Shell_BaffleCut / 100.0) * Ds / Pt_flow));
            // Covers the inlet and outlet end sections. Ncl is at least 1 from the geometry, so
            // the ratio is finite.
            double dP_e = 2.0 * dP_tb * (1.0 + (double)Ncw / geo.Ncl) * Jb;

            // 4. Nozzle pressure losses
            double dP_nozzles = 0;
            // Both shell nozzles use this same flow, so equal diameters add equal dynamic heads.
            double m_dot = G_w; // mass flow through crossflow area

            // Shell inlet nozzle
            if (props.Nozzle_ShellIn_Di > 0)
            {
                double A_noz = PI / 4.0 * Pow(props.Nozzle_ShellIn_Di / 1000.0, 2.0);
                double vel = m_dot / (rho * A_noz + 1e-30);
                dP_nozzles += 0.5 * rho * vel * vel; // inlet nozzle dynamic head
            }
            // Shell outlet nozzle
            if (props.Nozzle_ShellOut_Di > 0)
            {
                double A_noz = PI / 4.0 * Pow(props.Nozzle_ShellOut_Di / 1000.0, 2.0);
                double vel = m_dot / (rho * A_noz + 1e-30);
                dP_nozzles += 0.5 * rho * vel * vel;
            }

            double dP_s = dP_tb_corr + dP_w + dP_e + dP_nozzles;
            return dP_s;
        }

        /// <summary>
        /// Tube-side heat transfer coefficient (Dittus-Boelter / Sieder-Tate).
        /// Returns W/(m²·K).
        /// </summary>
        public static double ComputeTubeSideCoeff(
            double Re, double Pr, double k,    // properties at bulk conditions
            double di, double L,                // tube ID and length
            double mu_w, double mu_bulk,
            bool isHeating)                     // true if tube fluid is being heated
        {
            Re = Max(Re, 1.0);
            Pr = Max(Pr, 0.1);
            k = Max(k, 0.001);
            di = Max(di, 0.0001);

            double Nu;

            // Re of 1e4 and above is turbulent, 2300 and below is laminar, and the range between
            // is interpolated linearly in Nu.
            if (Re >= 1e4)
            {
                // Gnielinski for turbulent flow
                double f = Pow(0.79 * Log(Re) - 1.64, -2.0);
                Nu = (f / 8.0) * (Re - 1000.0) * Pr / (1.0 + 12.7 * Sqrt(f / 8.0) * (Pow(Pr, 2.0 / 3.0) - 1.0));
                // Viscosity correction
                if (mu_w > 0 && mu_bulk > 0)
                    Nu *= Pow(mu_bulk / mu_w, 0.14);
            }
            else if (Re <= 2300)
            {
                // Sieder-Tate for laminar
                double GzPr = Re * Pr * di / L;
                // L must be positive. The 3.66 floor is applied after the viscosity factor, so it
                // also bounds the corrected value.
                Nu = 1.86 * Pow(GzPr, 1.0 / 3.0);
                if (mu_w > 0 && mu_bulk > 0)
                    Nu *= Pow(mu_bulk / mu_w, 0.14);
                Nu = Max(Nu, 3.66); // minimum for fully developed laminar
            }
            else
            {
                // Transition region — interpolate
                double Nu_lam = ComputeTubeSideCoeff(2300, Pr, k, di, L, mu_w, mu_bulk, isHeating) * di / k;
                double Nu_turb = ComputeTubeSideCoeff(10000, Pr, k, di, L, mu_w, mu_bulk, isHeating) * di / k;
                double frac = (Re - 2300) / (10000 - 2300);
                Nu = Nu_lam + frac * (Nu_turb - Nu_lam);
            }

            double hi = Nu * k / di;
            return Max(hi, 1.0);
        }

        /// <summary>
        /// Tube-side pressure drop per Serth Eq 7.30 (Churchill) with nozzle losses.
        /// </summary>
        public static double ComputeTubePressureDrop(
            double Re,          // tube-side Reynolds number
            double rho,         // tube-side fluid density, kg/m³
            double v,           // tube-side velocity, m/s
            double di,          // tube ID, m
            double L,           // tube length, m
            int Ntp,            // number of tube passes per shell
            double roughness,   // tube wall roughness, mm
            double nozzleDiIn, double nozzleDiOut,
            double massFlow)    // total mass flow per tube, kg/s
        {
            rho = Max(rho, 0.01);
            v = Max(v, 0.001);

            // Re is not floored in this method, so it must be positive; Re = 0 makes a and e
            // infinite.
            double epsilon_D = roughness / 1000.0 / di;
            // Churchill (1977) explicit approximation
            double a = 7.0 / Re;
            double b = Pow(a, 0.9) + 0.27 * epsilon_D;
            double c = 2.457 * Log(1.0 / b);
            double d = Pow(c, 16.0);
            double e = 37530.0 / Re;
            double f_cd = Pow(e, 16.0);
            // Churchill's single expression covers laminar, transition and turbulent flow without
            // a branch.
            double f = 8.0 * Pow(Pow(8.0 / Re, 12.0) + 1.0 / Pow(d + f_cd, 1.5), 1.0 / 12.0);

            // Darcy form f * (L/di) * rho * v^2 / 2 for one pass, multiplied by Ntp below.
            double dP_f = f * (L / di) * rho * v * v / 2.0; // Pa, single pass

            // Total friction for all tube passes
            double dP_f_total = Ntp * dP_f;

            // Return bend loss: 4 velocity heads per pass
            double dP_r = Ntp * 4.0 * rho * v * v / 2.0;

            // Nozzle losses
            double dP_noz = 0;
            if (nozzleDiIn > 0)
            {
                // Nozzle diameters are used as passed, without the /1000 applied to the shell
                // nozzles.
                double A_noz = PI / 4.0 * nozzleDiIn * nozzleDiIn;
                double vel = massFlow / (rho * A_noz + 1e-30);
                dP_noz += rho * vel * vel / 2.0;
            }
            if (nozzleDiOut > 0)
            {
                double A_noz = PI / 4.0 * nozzleDiOut * nozzleDiOut;
                double vel = massFlow / (rho * A_noz + 1e-30);
                dP_noz += rho * vel * vel / 2.0;
            }

            return dP_f_total + dP_r + dP_noz;
        }

        /// <summary>
        /// Performs Flow Induced Vibration (FIV) analysis per Serth section 11.2.
        /// Checks vortex shedding and fluid elastic instability (TEMA).
        /// </summary>
        public static List<string> CheckVibration(STHXPropertiesAdvanced props, DerivedGeometry geo,
            double v_crossflow, double rho_shell)
        {
            // An empty list means neither check fired.
            var warnings = new List<string>();

            double De = props.Tube_De / 1000.0;
            double Di = props.Tube_Di / 1000.0;
            double Sb = props.Shell_BaffleSpacing;

            // Tube natural frequency
            double fn = 0.0; // Hz

            // Compute natural frequency from beam theory (simplified)
            // f_n ≈ (C_b / span^2) * sqrt(EI / m_eff)
            double E_steel = 2.0e11; // Pa, Young's modulus
            double I_tube = PI / 64.0 * (Pow(De, 4) - Pow(Di, 4)); // m^4, tube second moment of area
            double rho_tube = 7850; // kg/m³, tube material density
            double A_tube = PI / 4.0 * (De * De - Di * Di);
            double m_tube = rho_tube * A_tube;
            // Fluid inside the tube and shell-side added mass, per unit length
            double m_added = 1.0 * rho_shell * PI / 4.0 * Di * Di;
            // Effective mass adds the fluid inside the tube and the displaced shell fluid, both at
            // rho_shell.
            double m_eff = m_tube + m_added + rho_shell * PI / 4.0 * De * De; // effective total mass per unit length

            if (Sb > 0 && m_eff > 0)
            {
                // The span is the baffle spacing. fn stays 0 when Sb is not positive, and that
                // skips both checks below.
                fn = 22.4 / (2.0 * PI) * Sqrt(E_steel * I_tube / (m_eff * Pow(Sb, 4)));
            }

            // 1. Vortex shedding frequency (Serth Eq 11.7)
            //    f_v = 0.2 * v / De
            double fv = (De > 0) ? 0.2 * v_crossflow / De : 0;

            // Check: f_n/f_v should not be 0.8 < ratio < 1.2
            if (fn > 0 && fv > 0)
            {
                double ratio = fv / fn;
                // Warns only strictly inside the 0.8 to 1.2 ratio band.
                if (ratio > 0.8 && ratio < 1.2)
                {
                    warnings.Add($"VIBRATION WARNING: Vortex shedding frequency ({fv:F1} Hz) is near tube natural frequency " +
                        $"({fn:F1} Hz). Ratio = {ratio:F3}.");
                }
            }

            // 2. Critical velocity for fluid elastic instability (Serth Eq 11.8-11.10)
            // v_crit = 3.3 * fn * De * sqrt(0.02π * m_eff / (ρ_shell * De²))
            double v_crit = 0;
            if (De > 0 && rho_shell > 0 && m_eff > 0)
            {
                // v_crit scales linearly with fn, so a zero fn leaves it 0 and skips the check.
                v_crit = 3.3 * fn * De * Sqrt(0.02 * PI * m_eff / (rho_shell * De * De));
            }

            if (v_crit > 0)
            {
                double velRatio = v_crossflow / v_crit;
                // Warns above 70% of the critical velocity.
                if (velRatio > 0.7)
                {
                    warnings.Add($"VIBRATION WARNING: Cross-flow velocity ({v_crossflow:F2} m/s) exceeds 70% of " +
                        $"critical FEI velocity ({v_crit:F2} m/s). Ratio = {velRatio:F3}.");
                }
            }

            return warnings;
        }
    }
}
