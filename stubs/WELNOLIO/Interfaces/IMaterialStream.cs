// Stand-in for the host simulator: a material stream as plug-ins read it (MaterialStream implements it).
using System.Collections.Generic;
using WELNOLIO.Thermodynamics.BaseClasses;

namespace WELNOLIO.Interfaces
{
    public interface IMaterialStream : ISimulationObject
    {
        /// <summary>0 mixture, 1 overall liquid, 2 vapour, 3-5 liquids, 6 aqueous, 7 solid.</summary>
        Dictionary<int, Phase> Phases { get; set; }

        /// <summary>mol/s</summary>
        double GetMolarFlow();
    }
}
