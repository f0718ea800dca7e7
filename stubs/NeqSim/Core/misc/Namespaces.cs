// Stand-ins for the remaining NeqSim types that 023 names in signatures, attributes and
// casts: plain, with the members called (none but the UNIFAC group's).
using System;

namespace neqsim.thermo.atomElement
{
    [Serializable]
    public class Element
    {
    }

    /// <summary>A UNIFAC subgroup of a component: main group, volume R, area Q and count n.</summary>
    [Serializable]
    public class UnifacGroup
    {
        private readonly int subGroup;
        private readonly int mainGroup;
        private readonly double r;
        private readonly double q;
        private readonly double n;

        public UnifacGroup(int subGroup, int mainGroup, double r, double q, double n)
        {
            this.subGroup = subGroup;
            this.mainGroup = mainGroup;
            this.r = r;
            this.q = q;
            this.n = n;
        }

        public int getSubGroup() => subGroup;
        public int getMainGroup() => mainGroup;
        public double getR() => r;
        public double getQ() => q;
        public double getN() => n;
    }
}

namespace neqsim.physicalProperties
{
    [Serializable]
    public class PhysicalPropertyHandler
    {
    }
}

namespace neqsim.physicalProperties.physicalPropertySystem
{
    public interface PhysicalPropertiesInterface
    {
    }
}

namespace neqsim.util.exception
{
    public class TooManyIterationsException : java.lang.Exception
    {
        public TooManyIterationsException(string message) : base(message)
        {
        }
    }
}
