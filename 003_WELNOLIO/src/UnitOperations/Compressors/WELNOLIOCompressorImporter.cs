/*
 * Turns the dialog's import choices into a flat dictionary keyed by property name. Shared fields
 * from the entry and the user's selections are always written. Each frame block that has a
 * selection then adds its own keys, and a centrifugal frame's performance map is unrolled into
 * numbered keys. Values are stored boxed as object, so strings, numbers, a nullable stage count
 * and double arrays sit side by side.
 */
using System.Collections.Generic;
using System.Linq;

namespace WELNOLIO.UnitOperations.Compressors
{
    public static class WELNOLIOCompressorImporter
    {
        public static Dictionary<string, object> CreateProperties(CompressorImportEventArgs args)
        {
            // Selection entries can hold null when the dialog had nothing to choose from.
            var props = new Dictionary<string, object>
            {
                ["Tag"] = args.TagName,
                ["ComponentDescription"] = args.CompressorEntry.Description,
                ["CatalogId"] = args.CompressorEntry.Id,
                ["Category"] = args.CompressorEntry.Category.ToString(),
                ["Subtype"] = args.CompressorEntry.Subtype.ToString(),
                ["API_Standard"] = args.CompressorEntry.ApiStandard,
                ["DesignSpeedRpm"] = args.DesignSpeedRpm,
                ["GasName"] = args.SelectedGasName,
                ["CasingMaterial"] = args.SelectedCasingMaterial,
                ["SealType"] = args.SelectedSealType,
                ["DriverType"] = args.SelectedDriverType
            };

            if (args.SelectedCentrifugalFrame != null)
            {
                var f = args.SelectedCentrifugalFrame;
                props["Frame"] = f.Frame;
                props["ImpellerDiameterMm"] = f.ImpellerDiameterMm;
                // A null stage count is stored as a null value.
                props["Stages"] = f.Stages;
                props["MaxPolytropicHead_kJkg"] = f.MaxPolytropicHeadKJkg;
                props["FlowMin_Am3h"] = f.InletFlowMinAm3h;
                props["FlowMax_Am3h"] = f.InletFlowMaxAm3h;
                // The count lets a reader loop over the numbered keys. With 3 speed lines it
                // writes SpeedLine_0 to SpeedLine_2, each with a Fraction and with Phi, Psi and
                // EtaP arrays of equal length in point order.
                props["PerformanceMap_SpeedLineCount"] = f.Map.SpeedLines.Count;
                for (int i = 0; i < f.Map.SpeedLines.Count; i++)
                {
                    var sl = f.Map.SpeedLines[i];
                    props[$"SpeedLine_{i}_Fraction"] = sl.SpeedFraction;
                    props[$"SpeedLine_{i}_Phi"] = sl.Points.Select(pt => pt.Phi).ToArray();
                    props[$"SpeedLine_{i}_Psi"] = sl.Points.Select(pt => pt.Psi).ToArray();
                    props[$"SpeedLine_{i}_EtaP"] = sl.Points.Select(pt => pt.EtaP).ToArray();
                }
            }
            // The frame blocks are independent ifs, so if more than one frame were set, a later
            // block would overwrite the shared "Frame" key.
            if (args.SelectedRecipFrame != null)
            {
                var f = args.SelectedRecipFrame;
                props["Frame"] = f.Frame;
                props["Throws"] = f.Throws;
                props["StrokeMm"] = f.StrokeMm;
                props["SpeedRpm"] = f.SpeedRpm;
                props["MaxRodLoadKN"] = f.MaxRodLoadKN;
                props["BoreMin_mm"] = f.CylinderBoreMinMm;
                props["BoreMax_mm"] = f.CylinderBoreMaxMm;
            }
            // Only four screw values are copied; the flow range and power limits stay on the
            // catalog entry.
            if (args.SelectedScrewFrame != null)
            {
                var f = args.SelectedScrewFrame;
                props["Frame"] = f.Frame;
                props["RotorDiameterMm"] = f.RotorDiameterMm;
                props["BuiltInVolumeRatio"] = f.BuiltInVolumeRatio;
                props["IsentropicEfficiency"] = f.IsentropicEfficiencyDesign;
            }
            return props;
        }
    }
}
