// Stand-in for the host simulator: base of the electrolyte property packages, with its electrolyte helpers.
using System;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    [Serializable]
    public abstract class ElectrolyteBasePropertyPackage : PropertyPackage
    {
        [NonSerialized] public Electrolyte m_elec = new Electrolyte();

        protected ElectrolyteBasePropertyPackage() { }

        /// <summary>comode: created for CAPE-OPEN use (nothing differs here).</summary>
        protected ElectrolyteBasePropertyPackage(bool comode) { }
    }
}
