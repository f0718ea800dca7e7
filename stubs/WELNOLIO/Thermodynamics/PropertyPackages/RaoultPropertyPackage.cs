// Stand-in for the host simulator: the ideal package (Raoult's law), the base class's own models.
using System;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    [Serializable]
    public class RaoultPropertyPackage : PropertyPackage
    {
        public RaoultPropertyPackage() { ComponentName = "Raoult's Law"; ComponentDescription = "Ideal vapour and liquid phases."; }
    }
}
