/*
 * Copies catalog selections onto existing pump, compressor and valve unit operations. Each Apply
 * method casts the target to its concrete class, overwrites its tag and description, sets the
 * model inputs the selection supports, and records identifying fields in the object's
 * ExtraProperties dictionary. The extenders call these methods after the user picks a target, and
 * any exception thrown here, including a failed cast, propagates to their catch blocks. Pump
 * curves are sampled from polynomial coefficients through EvalPoly, while compressor curves are
 * converted from dimensionless map points, one set per speed line.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using WELNOLIO.Interfaces;
using WELNOLIO.UnitOperations.UnitOperations;
using WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps;
using WELNOLIO.UnitOperations.Pumps;
using WELNOLIO.UnitOperations.Compressors;
using WELNOLIO.UnitOperations.Valves;
using Curve = WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps.Curve;

namespace WELNOLIO.Extensions.EquipmentDB
{
    /// <summary>
    /// Helper class that applies catalog import data to WELNOLIO unit operation objects.
    /// </summary>
    internal static class WELNOLIOApplier
    {
        // ── Pump Application ──

        internal static void ApplyPumpData(ISimulationObject pumpObj, PumpImportResult data)
        {
            // The direct cast throws InvalidCastException unless the object is this Pump class;
            // the picker only offers objects whose type name is Pump.
            WELNOLIO.UnitOperations.UnitOperations.Pump pump =
                (WELNOLIO.UnitOperations.UnitOperations.Pump)pumpObj;

            // Set tag
            pump.GraphicObject.Tag = data.CatalogId + " " + data.Frame;
            // The multi-line description carries the design point. Below it, a positive
            // EfficiencyDesign such as 0.78 becomes Eficiencia 78, while zero or less keeps the
            // current value; PumpType changes only for centrifugal entries.
            pump.ComponentDescription =
                string.Format("{0}\nFrame: {1} | Impeller: {2} mm", data.Description, data.Frame, data.SelectedImpellerMm) +
                string.Format("\nQ={0:F1} m³/h | H={1:F1} m | η={2:P0}",
                    data.QDesignM3h, data.HDesignM, data.EfficiencyDesign) +
                "\nMaterial: " + data.MaterialGroup + " | Seal: " + data.SealArrangement;

            // Set efficiency
            if (data.EfficiencyDesign > 0) pump.Eficiencia = data.EfficiencyDesign * 100.0;

            // Pump type from category
            if (data.Category == PumpCategory.Centrifugal)
                pump.PumpType = "Centrifugal";

            // Apply curves if available
            if (data.HeadCoeffs != null && data.HeadCoeffs.Length > 0)
            {
                // Curves are written only when head coefficients exist; efficiency and NPSHr
                // curves are optional extras. The mode switches to Curves only inside this block,
                // so a pump without head coefficients keeps its calculation mode.
                CurveSet curveSet = pump.PumpCurveSet;
                // The diameter is stored in millimetres together with its unit string; the speed
                // is copied only when the catalog gives one, otherwise the current impeller speed
                // stays.
                curveSet.ImpellerDiameter = data.SelectedImpellerMm;
                curveSet.ImpellerDiameterUnit = "mm";

                if (data.SpeedRpm.HasValue)
                    curveSet.ImpellerSpeed = data.SpeedRpm.Value;

                // Generate Head Curve from polynomial
                int points = 20;
                // Sampling spans 0.3 to 1.5 times the design flow; for QDesignM3h = 100, that is
                // 30 to 150 m³/h.
                double minFlow = data.QDesignM3h * 0.3;  // 30% of design
                double maxFlow = data.QDesignM3h * 1.5;  // 150% of design

                if (data.HeadCoeffs.Length > 0)
                {
                    Curve headCurve = curveSet.CurveHead;
                    // Clearing first makes a repeat import replace the points instead of appending
                    // them to the old curve.
                    headCurve.X.Clear();
                    headCurve.Y.Clear();
                    headCurve.xunit = "m3/h";
                    headCurve.yunit = "m";
                    headCurve.CvType = CurveType.Head;
                    headCurve.Enabled = true;

                    for (int i = 0; i < points; i++)
                    {
                        // Twenty evenly spaced flows with both ends included: for 30 to 150 the
                        // step is 120 / 19 ≈ 6.32, so i = 0 gives 30 and i = 19 gives 150.
                        // Multiplying before dividing keeps the arithmetic in double.
                        double q = minFlow + (maxFlow - minFlow) * i / (points - 1);
                        double h = EvalPoly(data.HeadCoeffs, q);
                        headCurve.X.Add(q);
                        headCurve.Y.Add(h);
                    }
                }

                // Generate Efficiency Curve
                if (data.EfficiencyCoeffs != null && data.EfficiencyCoeffs.Length > 0)
                {
                    // Uses the same 20 flows as the head curve, so all pump curves share one x
                    // grid.
                    Curve effCurve = curveSet.CurveEfficiency;
                    effCurve.X.Clear();
                    effCurve.Y.Clear();
                    effCurve.xunit = "m3/h";
                    effCurve.yunit = "%";
                    effCurve.CvType = CurveType.Efficiency;
                    effCurve.Enabled = true;

                    for (int i = 0; i < points; i++)
                    {
                        double q = minFlow + (maxFlow - minFlow) * i / (points - 1);
                        double eta = EvalPoly(data.EfficiencyCoeffs, q);
                        effCurve.X.Add(q);
                        effCurve.Y.Add(eta * 100.0);  // Convert 0-1 to percentage
                    }
                }

                // Generate NPSHr Curve
                if (data.NPSHrCoeffs != null && data.NPSHrCoeffs.Length > 0)
                {
                    // NPSHr is evaluated on the same flow grid and stored in metres without
                    // scaling.
                    Curve npshCurve = curveSet.CurveNPSHr;
                    npshCurve.X.Clear();
                    npshCurve.Y.Clear();
                    npshCurve.xunit = "m3/h";
                    npshCurve.yunit = "m";
                    npshCurve.CvType = CurveType.NPSHr;
                    npshCurve.Enabled = true;

                    for (int i = 0; i < points; i++)
                    {
                        double q = minFlow + (maxFlow - minFlow) * i / (points - 1);
                        double npshr = EvalPoly(data.NPSHrCoeffs, q);
                        npshCurve.X.Add(q);
                        npshCurve.Y.Add(npshr);
                    }
                }

                // Switch to Curves mode
                pump.CalcMode = WELNOLIO.UnitOperations.UnitOperations.Pump.CalculationMode.Curves;
            }

            // Store catalog metadata in ExpandoObject
            IDictionary<string, object> extra = pump.ExtraProperties;
            // Keys are added or overwritten through the dictionary interface; null strings are
            // stored as empty strings, while CatalogId and Frame are stored as given.
            extra["CatalogId"] = data.CatalogId;
            extra["Frame"] = data.Frame;
            extra["ImpellerDiameterMm"] = data.SelectedImpellerMm;
            extra["MaterialGroup"] = data.MaterialGroup ?? "";
            extra["SealArrangement"] = data.SealArrangement ?? "";
            extra["Api610Type"] = data.Api610Type ?? "";
        }

        // ── Compressor Application ──

        internal static void ApplyCompressorData(ISimulationObject compObj, CompressorImportEventArgs data)
        {
            WELNOLIO.UnitOperations.UnitOperations.Compressor comp =
                (WELNOLIO.UnitOperations.UnitOperations.Compressor)compObj;

            // Set tag
            comp.GraphicObject.Tag = data.TagName;
            // The description joins entry fields and chosen options with newlines. Below it, the
            // speed is truncated to int, so 3599.9 rpm becomes 3599, and EquipType changes only
            // for centrifugal or reciprocating entries.
            comp.ComponentDescription =
                data.CompressorEntry.Description +
                "\nAPI: " + data.CompressorEntry.ApiStandard +
                string.Format("\nCategory: {0} / {1}", data.CompressorEntry.Category, data.CompressorEntry.Subtype) +
                "\nDriver: " + data.SelectedDriverType +
                " | Seal: " + data.SelectedSealType +
                "\nCasing: " + data.SelectedCasingMaterial;

            // Speed
            comp.Speed = (int)data.DesignSpeedRpm;

            // Equipment type
            if (data.CompressorEntry.Category == CompressorCategory.Centrifugal)
                comp.EquipType = "Centrifugal";
            else if (data.CompressorEntry.Category == CompressorCategory.Reciprocating)
                comp.EquipType = "Reciprocating";

            // Apply performance curves based on category
            if (data.SelectedCentrifugalFrame != null)
            {
                // Centrifugal data replaces the whole curve table: Curves is emptied and refilled
                // with one head curve and one efficiency curve per speed line. The mode switches
                // to Curves only when at least one row was written.
                CentrifugalFrame frame = data.SelectedCentrifugalFrame;

                // Polytropic process path with speed-line curves
                comp.ProcessPath = WELNOLIO.UnitOperations.UnitOperations.Compressor.ProcessPathType.Polytropic;
                comp.Curves.Clear();

                foreach (SpeedLine sl in frame.Map.SpeedLines)
                {
                    // The table key is the line's speed in rpm, truncated: 0.9 × 10000 gives 9000.
                    // When two lines truncate to the same rpm, only the later one is kept.
                    int speedRpm = (int)(sl.SpeedFraction * frame.DesignSpeedRpm);

                    // Each row maps the keys HEAD and EFF to its curves, matching the names given
                    // to the Curve objects.
                    var rowData = new System.Collections.Generic.Dictionary<string, Curve>();

                    // Head curve
                    Curve headCurve = new Curve("HEAD", "Head",
                        WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps.CurveType.Head);
                    headCurve.xunit = "m3/h";
                    headCurve.yunit = "kJ/kg";
                    headCurve.Enabled = true;

                    // Efficiency curve
                    Curve effCurve = new Curve("EFF", "Efficiency",
                        WELNOLIO.UnitOperations.UnitOperations.Auxiliary.PumpOps.CurveType.Efficiency);
                    effCurve.xunit = "m3/h";
                    effCurve.yunit = "%";
                    effCurve.Enabled = true;

                    // Map points are dimensionless, phi = Q/(n·d³) and psi = h/(n²·d²) with n in rev/s
                    // (as CompressorCatalogService reads them), taken at this line's speed.
                    double n = sl.SpeedFraction * frame.DesignSpeedRpm / 60.0;
                    // At 9000 rpm, n = 150 rev/s; a 300 mm impeller gives d = 0.3 m.
                    double d = frame.ImpellerDiameterMm / 1000.0;
                    foreach (MapPoint pt in sl.Points)
                    {
                        // With those values and phi = 0.05: 0.05 × 150 × 0.027 = 0.2025 m³/s, and
                        // × 3600 gives 729 m³/h. With psi = 0.5: 0.5 × 22500 × 0.09 = 1012.5 J/kg,
                        // and ÷ 1000 gives about 1.01 kJ/kg.
                        double flowM3h = pt.Phi * n * d * d * d * 3600.0;
                        double head = pt.Psi * n * n * d * d / 1000.0;

                        headCurve.X.Add(flowM3h);
                        headCurve.Y.Add(head);

                        effCurve.X.Add(flowM3h);
                        // Head and efficiency share their flow values point for point; EtaP is a
                        // fraction, so 0.82 is stored as 82.
                        effCurve.Y.Add(pt.EtaP * 100.0);
                    }

                    rowData["HEAD"] = headCurve;
                    rowData["EFF"] = effCurve;
                    // Assigning by key adds or replaces the row for this speed.
                    comp.Curves[speedRpm] = rowData;
                }

                // Set efficiency
                if (frame.Map.SpeedLines.Any())
                {
                    // Use the design point efficiency from the highest speed line
                    MapPoint bestPoint = frame.Map.SpeedLines
                        .OrderByDescending(s => s.SpeedFraction).First()
                        .Points.OrderByDescending(p => p.EtaP).First();
                    // The chosen point is the one with the highest EtaP on the fastest line, and
                    // both efficiencies receive the same percentage. If that line has no points,
                    // First throws and the caller shows the error.
                    comp.PolytropicEfficiency = bestPoint.EtaP * 100.0;
                    comp.AdiabaticEfficiency = bestPoint.EtaP * 100.0;
                }

                // Switch calculation mode
                if (comp.Curves.Count > 0)
                    comp.CalcMode = WELNOLIO.UnitOperations.UnitOperations.Compressor.CalculationMode.Curves;
            }
            else if (data.SelectedRecipFrame != null)
            {
                // Reciprocating frames get no curves: the path becomes Adiabatic and any existing
                // Curves entries are left as they were.
                comp.ProcessPath = WELNOLIO.UnitOperations.UnitOperations.Compressor.ProcessPathType.Adiabatic;

                comp.AdiabaticEfficiency = 85.0;  // Typical for reciprocating
                comp.PolytropicEfficiency = 85.0;
            }

            // Store catalog metadata
            IDictionary<string, object> extra = comp.ExtraProperties;
            // Enums are stored by name via ToString; the entries using ?? never hold null.
            extra["CatalogId"] = data.CompressorEntry.Id;
            extra["Category"] = data.CompressorEntry.Category.ToString();
            extra["Subtype"] = data.CompressorEntry.Subtype.ToString();
            extra["API_Standard"] = data.CompressorEntry.ApiStandard ?? "";
            extra["DriverType"] = data.SelectedDriverType ?? "";
            extra["SealType"] = data.SelectedSealType ?? "";
            extra["CasingMaterial"] = data.SelectedCasingMaterial ?? "";
            extra["GasName"] = data.SelectedGasName ?? "";
        }

        // ── Valve Application ──

        internal static void ApplyValveData(ISimulationObject valveObj,
            ValveImportEventArgs data, IValveCatalog catalog)
        {
            // The catalog argument is needed only to resolve the selected trim's flow
            // characteristic; the cast throws for a target that is not a Valve.
            WELNOLIO.UnitOperations.UnitOperations.Valve valve =
                (WELNOLIO.UnitOperations.UnitOperations.Valve)valveObj;

            // Set tag
            valve.GraphicObject.Tag = data.TagName;
            // The subtype is appended only when it is non-null.
            string desc = data.ValveEntry.Description +
                          string.Format("\nType: {0} / {1}", data.ValveEntry.Category, data.ValveEntry.Type) +
                          (data.ValveEntry.Subtype != null ? " / " + data.ValveEntry.Subtype : "");
            if (data.SelectedSize != null)
            {
                // The size line is skipped when NPS is zero or less, but rated Cv and Kv are still
                // listed with one decimal.
                if (data.SelectedSize.NPS > 0)
                    desc += string.Format("\nSize: {0}\" DN{1}", data.SelectedSize.NPS, data.SelectedSize.DN);
                desc += string.Format("\nCv={0:F1} | Kv={1:F1}",
                    data.SelectedSize.CvRated, data.SelectedSize.KvRated);
            }
            desc += string.Format("\nClass {0} | {1}",
                data.SelectedPressureClass, data.SelectedEndConnection);
            desc += "\nActuator: " + data.SelectedActuator +
                    " | Fail: " + data.SelectedFailAction;
            valve.ComponentDescription = desc;

            // Apply sized Kv to valve
            if (data.SelectedSize != null)
            {
                // Kv becomes the active flow coefficient; without a selected size, the valve's
                // flow settings are not touched.
                valve.Kv = data.SelectedSize.KvRated;
                valve.FlowCoefficient = WELNOLIO.UnitOperations.UnitOperations.Valve.FlowCoefficientType.Kv;

                // xT and FL are copied only when positive, so a zero in the catalog keeps the
                // valve's current factor.
                if (data.SelectedSize.xT > 0)
                    valve.xT = data.SelectedSize.xT;
                if (data.SelectedSize.FL > 0)
                    valve.FL = data.SelectedSize.FL;

                // For control valves, enable the opening/Kv relationship
                if (data.ValveEntry.Category == ValveCategory.ControlValve)
                {
                    // Control valves are solved from opening and Kv, starting fully open with the
                    // opening-Kv relationship enabled.
                    valve.CalcMode = WELNOLIO.UnitOperations.UnitOperations.Valve.CalculationMode.OpeningbyCv;
                    valve.EnableOpeningKvRelationship = true;
                    valve.OpeningPct = 100.0;  // Default to full open

                    // Set the opening-Kv relationship type based on trim
                    if (data.SelectedTrimId != null)
                    {
                        // Any exception from the lookup, including a null trim, is swallowed, and
                        // the settings made above are kept.
                        try
                        {
                            var trim = catalog.GetTrimById(data.SelectedTrimId);
                            // Equal percentage maps to Logarithmic and quick opening to
                            // Exponential; any other characteristic leaves the relationship type
                            // as it was.
                            switch (trim.FlowCharacteristic)
                            {
                                case FlowCharacteristic.Linear:
                                    valve.DefinedOpeningKvRelationShipType =
                                        WELNOLIO.UnitOperations.UnitOperations.Valve.OpeningKvRelationshipType.Linear;
                                    break;
                                case FlowCharacteristic.EqualPercentage:
                                    valve.DefinedOpeningKvRelationShipType =
                                        WELNOLIO.UnitOperations.UnitOperations.Valve.OpeningKvRelationshipType.Logarithmic;
                                    break;
                                case FlowCharacteristic.QuickOpening:
                                    valve.DefinedOpeningKvRelationShipType =
                                        WELNOLIO.UnitOperations.UnitOperations.Valve.OpeningKvRelationshipType.Exponential;
                                    break;
                            }
                        }
                        catch { /* trim lookup optional */ }
                    }
                }
                else
                {
                    // Safety/Relief valve – use specified CalcMode
                    valve.CalcMode = WELNOLIO.UnitOperations.UnitOperations.Valve.CalculationMode.OpeningbyCv;
                    valve.OpeningPct = 100.0;  // Full open for safety valves in calculation
                }
            }

            // Store catalog metadata
            IDictionary<string, object> extra = valve.ExtraProperties;
            // Keys are added or overwritten. Enums are stored by name, PressureClass as given, and
            // missing strings as empty strings.
            extra["CatalogId"] = data.ValveEntry.Id;
            extra["Category"] = data.ValveEntry.Category.ToString();
            extra["Type"] = data.ValveEntry.Type.ToString();
            extra["Subtype"] = data.ValveEntry.Subtype ?? "";
            extra["PressureClass"] = data.SelectedPressureClass;
            extra["BodyMaterial"] = data.SelectedMaterialId ?? "";
            extra["TrimType"] = data.SelectedTrimId ?? "";
            extra["EndConnection"] = data.SelectedEndConnection ?? "";
            extra["Actuator"] = data.SelectedActuator ?? "";
            extra["FailAction"] = data.SelectedFailAction ?? "";
            extra["Packing"] = data.SelectedPacking ?? "";

            // Size keys are written only when a size is selected, so an import without one leaves
            // any NPS, DN, Cv, FL, xT or Fd from an earlier import in place.
            if (data.SelectedSize != null)
            {
                extra["NPS"] = data.SelectedSize.NPS;
                extra["DN"] = data.SelectedSize.DN;
                extra["Cv"] = data.SelectedSize.CvRated;
                extra["FL"] = data.SelectedSize.FL;
                extra["xT"] = data.SelectedSize.xT;
                extra["Fd"] = data.SelectedSize.Fd;
            }
        }

        // ── Utility ──

        private static double EvalPoly(double[] coeffs, double x)
        {
            // Coefficients are in ascending powers of x: {50, 0, -0.002} at x = 100 gives 50 + 0 −
            // 20 = 30; an empty array gives 0.
            double result = 0.0;
            for (int i = 0; i < coeffs.Length; i++)
                result += coeffs[i] * Math.Pow(x, i);
            return result;
        }
    }
}
