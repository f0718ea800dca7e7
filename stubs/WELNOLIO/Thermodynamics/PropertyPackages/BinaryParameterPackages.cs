// Stand-in for the host simulator: the packages whose models hold binary interaction parameters (GetModel):
// Peng-Robinson (kij), NRTL, UNIQUAC and Wilson. They hold the parameters and compute as the ideal package.
using System;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    [Serializable]
    public abstract class BinaryParameterPackage<TModel> : PropertyPackage where TModel : new()
    {
        private readonly TModel model = new TModel();

        protected BinaryParameterPackage(string name) { ComponentName = name; }

        public override object GetModel() => model;
    }

    [Serializable]
    public class PengRobinsonPropertyPackage : BinaryParameterPackage<PengRobinson> { public PengRobinsonPropertyPackage() : base("Peng-Robinson (PR)") { } }

    [Serializable]
    public class NRTLPropertyPackage : BinaryParameterPackage<NRTL> { public NRTLPropertyPackage() : base("NRTL") { } }

    [Serializable]
    public class UNIQUACPropertyPackage : BinaryParameterPackage<UNIQUAC> { public UNIQUACPropertyPackage() : base("UNIQUAC") { } }

    [Serializable]
    public class WilsonPropertyPackage : BinaryParameterPackage<WilsonModel> { public WilsonPropertyPackage() : base("Wilson") { } }
}
