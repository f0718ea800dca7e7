// Stand-in for the host simulator: the stream splitter (one inlet, three outlets), with the members
// plug-ins read: its mode, split ratios (0-1, one per outlet) or outlet flow specs (kg/s).
using System;
using System.Collections.Generic;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public class Splitter : HostUnitOperation
    {
        public enum OpMode { SplitRatios, StreamMassFlowSpec, StreamMoleFlowSpec }

        protected override ObjectType HostObjectType => ObjectType.Splitter;
        protected override int OutletCount => 3;

        public OpMode OperationMode { get; set; } = OpMode.SplitRatios;
        public List<double> Ratios { get; set; } = new List<double>();
        public double StreamFlowSpec { get; set; }
        public double Stream2FlowSpec { get; set; }
        /// <summary>Outlets in use.</summary>
        public int OutCount { get; set; } = 2;
    }
}
