// Stand-in for the host simulator: what the host's own one-inlet, one-outlet unit operations share: their
// object type and connectors (material inlet 0, outlet 0, energy), the outlet flashed at a pressure and a
// mass enthalpy, and the duty written to the energy stream on the energy connector.
using System;
using WELNOLIO.Drawing.SkiaSharp.GraphicObjects;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums.GraphicObjects;
using WELNOLIO.Thermodynamics.Streams;

namespace WELNOLIO.UnitOperations.UnitOperations
{
    [Serializable]
    public abstract class HostUnitOperation : UnitOpBaseClass
    {
        protected abstract ObjectType HostObjectType { get; }

        /// <summary>Material inlets and outlets the object's graphic gets.</summary>
        protected virtual int InletCount => 1;
        protected virtual int OutletCount => 1;

        public override void SetFlowsheet(IFlowsheet fs)
        {
            base.SetFlowsheet(fs);
            if (GraphicObject == null || GraphicObject.InputConnectors.Count > 0) return;
            GraphicObject.ObjectType = HostObjectType;
            for (int i = 0; i < InletCount; i++) GraphicObject.InputConnectors.Add(new ConnectionPoint { Type = ConType.ConIn });
            for (int i = 0; i < OutletCount; i++) GraphicObject.OutputConnectors.Add(new ConnectionPoint { Type = ConType.ConOut });
        }

        public override string GetDisplayName() => HostObjectType.ToString();

        /// <summary>Outlet 0 takes the inlet's compounds and flow at pressure P (Pa) and mass enthalpy
        /// H (kJ/kg), flashed PH.</summary>
        protected MaterialStream FlashOutlet(double P, double H)
        {
            var outlet = GetOutletMaterialStream(0);
            outlet.Assign(GetInletMaterialStream(0));
            outlet.SetPressure(P);
            outlet.SetMassEnthalpy(H);
            outlet.SetFlashSpec("PH");
            outlet.Calculate();
            return outlet;
        }

        /// <summary>The energy stream on the energy connector, if any, takes the duty (kW).</summary>
        protected void SetEnergyStream(double kW)
        {
            var es = GetEnergyStream();
            if (es != null) es.EnergyFlow = kW;
        }
    }
}
