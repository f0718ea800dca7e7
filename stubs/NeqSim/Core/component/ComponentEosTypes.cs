// Stand-ins for the NeqSim cubic components that 023's phases create: each sets its cubic
// constants (a = Omega_a R^2 Tc^2/Pc, b = Omega_b R Tc/Pc, Pc in bar) and its alpha function.
using System;
using neqsim.thermo.component.attractiveEosTerm;

namespace neqsim.thermo.component
{
    /// <summary>Soave-Redlich-Kwong.</summary>
    [Serializable]
    public class ComponentSrk : ComponentEos
    {
        public ComponentSrk(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
            a = calca();
            b = calcb();
            delta1 = 1.0;
            delta2 = 0.0;
            setAttractiveParameter(new AttractiveTermSrk(this));
        }

        public ComponentSrk(int number, double TC, double PC, double M, double a, double moles)
            : base(number, TC, PC, M, a, moles)
        {
        }

        public override double calca() => 0.42748 * neqsim.thermo.phase.Phase.R * neqsim.thermo.phase.Phase.R * criticalTemperature * criticalTemperature / criticalPressure;
        public override double calcb() => 0.08664 * neqsim.thermo.phase.Phase.R * criticalTemperature / criticalPressure;
    }

    /// <summary>Redlich-Kwong: SRK constants with alpha = Tr^-0.5.</summary>
    [Serializable]
    public class ComponentRK : ComponentSrk
    {
        public ComponentRK(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
            setAttractiveParameter(new AttractiveTermRk(this));
        }
    }

    /// <summary>
    /// SRK with the Peneloux volume shift c = 0.40768 (0.29441 - Z_RA) R Tc/Pc,
    /// Z_RA = 0.29056 - 0.08775 omega (Peneloux, Rauzy, Freze 1982).
    /// </summary>
    [Serializable]
    public class ComponentSrkPeneloux : ComponentSrk
    {
        public ComponentSrkPeneloux(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public override double getVolumeCorrection()
        {
            return 0.40768 * (0.29441 - (0.29056 - 0.08775 * acentricFactor)) * neqsim.thermo.phase.Phase.R * criticalTemperature / criticalPressure;
        }
    }

    /// <summary>
    /// Twu-Sim-Tassone cubic (u = 2.5, w = -1.5): Omega_a = 0.470507, Omega_b = 0.0740740
    /// (Twu, Sim, Tassone 2002), with Twu's generalised alpha (AttractiveTermTwu).
    /// </summary>
    [Serializable]
    public class ComponentTST : ComponentEos
    {
        public ComponentTST(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
            a = calca();
            b = calcb();
            delta1 = 3.0;
            delta2 = -0.5;
            setAttractiveParameter(new AttractiveTermTwu(this));
        }

        public override double calca() => 0.470507 * neqsim.thermo.phase.Phase.R * neqsim.thermo.phase.Phase.R * criticalTemperature * criticalTemperature / criticalPressure;
        public override double calcb() => 0.0740740 * neqsim.thermo.phase.Phase.R * criticalTemperature / criticalPressure;
    }

    /// <summary>Solid phase component: the SRK component of NeqSim's solid phases.</summary>
    [Serializable]
    public class ComponentSolid : ComponentSrk
    {
        public ComponentSolid(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }
    }

    [Serializable]
    public class ComponentWax : ComponentSolid
    {
        public ComponentWax(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }
    }

    /// <summary>
    /// CPA component base: SRK part only; Bij is the composition derivative of the linear
    /// covolume B = sum n_i b_i (zero). The association terms are not modelled.
    /// </summary>
    [Serializable]
    public class ComponentSrkCPA : ComponentSrk
    {
        public ComponentSrkCPA(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }

        public ComponentSrkCPA(int number, double TC, double PC, double M, double a, double moles)
            : base(number, TC, PC, M, a, moles)
        {
        }

        public virtual double getBij(int j) => 0.0;
        public virtual double calc_lngi(neqsim.thermo.phase.PhaseInterface phase) => throw Unmodelled();
        public virtual double calc_lngidV(neqsim.thermo.phase.PhaseInterface phase) => throw Unmodelled();
        public virtual double calc_lngij(int j, neqsim.thermo.phase.PhaseInterface phase) => throw Unmodelled();
    }

    [Serializable]
    public class ComponentElectrolyteCPAmiberix : ComponentSrkCPA
    {
        public ComponentElectrolyteCPAmiberix(string component_name, double moles, double molesInPhase, int compnumber)
            : base(component_name, moles, molesInPhase, compnumber)
        {
        }
    }
}
