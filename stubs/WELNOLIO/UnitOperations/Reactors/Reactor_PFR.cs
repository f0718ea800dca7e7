// Stand-in for the host simulator: the plug-flow reactor, with the members plug-ins read after the host
// calculated it: sizes (m, m3), tubes, residence time (s), catalyst (kg/m3, m) and the profile along it:
// (position m, T K, P Pa, per compound mole fraction and concentration mol/m3).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.Reactors
{
    [Serializable]
    public class Reactor_PFR : Reactor
    {
        protected override ObjectType HostObjectType => ObjectType.RCT_PFR;

        public string ReactorSizingType { get; set; } = "Length";
        public double Volume { get; set; }
        public double Length { get; set; }
        public double Diameter { get; set; }
        public int NumberOfTubes { get; set; } = 1;
        public double ResidenceTime { get; set; }
        public double CatalystLoading { get; set; }
        public double CatalystVoidFraction { get; set; }
        public double CatalystParticleDiameter { get; set; }
        public List<Tuple<double, double, double, List<PFRProfileItem>>> Profile { get; set; } = new List<Tuple<double, double, double, List<PFRProfileItem>>>();
    }

    [Serializable]
    public class PFRProfileItem
    {
        public string Compound { get; set; } = "";
        public double MolarFraction { get; set; }
        public double MolarConcentration { get; set; }
    }
}
