// Stand-in for the host simulator: what the flashes hand to the convergence assistant's Manager (the request
// the flash answered and its result), recorded once the Manager is initialised.
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;

namespace WELNOLIO.Thermodynamics.PropertyPackages
{
    public abstract partial class PropertyPackage
    {
        private void RecordSolverData(FlashCalculationType calctype, double[] z, double val2, FlashCalculationResult r)
        {
            if (!Manager.Initialized) return;
            var req = new ConvergenceHelperRequest { ModelName = ComponentName, CompoundNames = RET_VNAMES(), MixtureMolarFlows = z };
            switch (calctype)
            {
                case FlashCalculationType.PressureTemperature: req.RequestType = ConvergenceHelperRequestType.TPFlash; req.Temperature = r.CalculatedTemperature; break;
                case FlashCalculationType.PressureEnthalpy: req.RequestType = ConvergenceHelperRequestType.PHFlash; req.MassEnthalpy = val2; break;
                case FlashCalculationType.PressureEntropy: req.RequestType = ConvergenceHelperRequestType.PSFlash; req.MassEntropy = val2; break;
                case FlashCalculationType.PressureVaporFraction: req.RequestType = ConvergenceHelperRequestType.PVFlash; req.VaporMolarFraction = val2; break;
                case FlashCalculationType.TemperatureVaporFraction: req.RequestType = ConvergenceHelperRequestType.TVFlash; req.VaporMolarFraction = val2; req.Temperature = r.CalculatedTemperature; break;
            }
            if (calctype != FlashCalculationType.TemperatureVaporFraction) req.Pressure = r.CalculatedPressure;
            double V = r.VaporPhaseMoleFraction;
            Manager.StoreData(new SolverData
            {
                Request = req, Temperature = r.CalculatedTemperature.Value, Pressure = r.CalculatedPressure.Value, VaporMolarFraction = V,
                VaporMolarFlows = r.VaporPhaseMoleFractions.Select(y => y * V).ToArray(),
                Liquid1MolarFlows = r.LiquidPhase1MoleFractions.Select(x => x * (1 - V)).ToArray(),
                KValuesVL1 = r.Kvalues,
            });
        }
    }
}
