/*
 * Enumerates species roles, phases and reaction kinds for the equilibrium solver; this SpeciesType
 * is separate from the ElectrolyteNRTL one and adds neutral, gas and solid roles.
 */
using Newtonsoft.Json;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages;

namespace EquilibriumSolver
{
    public enum SpeciesType
    {
        Solvent,
        Cation,
        Anion,
        Neutral,
        Gas,
        Solid
    }

    public enum Phase
    {
        Aqueous,
        Solid,
        Gas
    }

    public enum ReactionType
    {
        AcidBase,
        Precipitation,
        Complexation,
        VLE
    }
}
