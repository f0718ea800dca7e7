// Stand-in for the rest of NeqSim's PhaseEos surface: members that 023 overrides (or calls on
// its base) but that no job here computes. Each says so when called.
using System;
using System.Runtime.CompilerServices;
using neqsim.physicalProperties.physicalPropertySystem;
using neqsim.thermo.component;
using neqsim.thermo.mixingRule;
using neqsim.thermo.system;

namespace neqsim.thermo.phase
{
    public abstract partial class PhaseEos
    {
        /// <summary>
        /// Each member here only throws the exception that Unmodelled gives, unlike NeqSim's
        /// PhaseEos, which computes them from the cubic equation: calcPressure gives the pressure
        /// at the phase's volume, F the reduced residual Helmholtz energy, and dFdN, dFdNdN and the
        /// dFdx matrices its derivatives in the moles.
        /// </summary>
        public virtual double calcAT(PhaseInterface pi, double d1, double d2, int i) => throw Unmodelled();
        public virtual double calcATT(PhaseInterface pi, double d1, double d2, int i) => throw Unmodelled();
        public virtual double calcf() => throw Unmodelled();
        public virtual double calcg() => throw Unmodelled();
        public virtual double calcPressure() => throw Unmodelled();
        public virtual double calcPressuredV() => throw Unmodelled();
        public virtual double dFdN(int i) => throw Unmodelled();
        public virtual double dFdNdN(int i1, int i2) => throw Unmodelled();
        public virtual double dFdNdT(int i) => throw Unmodelled();
        public virtual double dFdNdV(int i) => throw Unmodelled();
        public virtual double dFdVdVdV() => throw Unmodelled();
        public virtual double[][] dFdxdxMatrix() => throw Unmodelled();
        public virtual double[][] dFdxdxMatrixSimple() => throw Unmodelled();
        public virtual double[] dFdxMatrix() => throw Unmodelled();
        public virtual double[] dFdxMatrixSimple() => throw Unmodelled();
        public virtual void displayInteractionCoefficients(string str) => throw Unmodelled();
        public virtual double F() => throw Unmodelled();
        public virtual double FVVV() => throw Unmodelled();
        public virtual double fVVV() => throw Unmodelled();
        public virtual double getAresTV() => throw Unmodelled();
        public virtual double[][] getdTVndSVnJaobiMatrix() => throw Unmodelled();
        public virtual double getdUdSdSVn() => throw Unmodelled();
        public virtual double getdUdSdVn(PhaseInterface pi) => throw Unmodelled();
        public virtual double getdUdSVn() => throw Unmodelled();
        public virtual double getdUdVdVSn(PhaseInterface pi) => throw Unmodelled();
        public virtual double getdUdVSn() => throw Unmodelled();
        public virtual double getdVdrho() => throw Unmodelled();
        public virtual double getF() => throw Unmodelled();
        public virtual double getf_loc() => throw Unmodelled();
        public virtual double getGamma2() => throw Unmodelled();
        public virtual double[] getGradientVector() => throw Unmodelled();
        public virtual string getMixingRuleName() => throw Unmodelled();
        public virtual double getPressureAttractive() => throw Unmodelled();
        public virtual double getPressureRepulsive() => throw Unmodelled();
        public virtual double[][] getUSVHessianMatrix() => throw Unmodelled();
        public virtual double gVVV() => throw Unmodelled();
        public virtual double molarVolume2(double d1, double d2, double d3, double d4, int i) => throw Unmodelled();
    }
}
