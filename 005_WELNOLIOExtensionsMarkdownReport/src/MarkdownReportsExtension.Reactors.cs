/*
 * Builds Markdown report text for six reactor unit operations, one method per reactor kind, each
 * returning a string from its own StringBuilder. Every method writes the same skeleton in the same
 * order: a heading with the object's tag and optional italic description, the inlet stream block,
 * ReactorCommonSections with any reactor-specific rows, the reactor-specific tables or charts, and
 * then the outlet stream blocks. Five methods call ReactorConversionsSection just before the
 * outlets; the Reaktoro method does not and writes only one outlet. Percentages and chart labels
 * share the _cf format and _ci culture fields, so changing those changes every report here.
 */
using System;
using System.Linq;
using System.Text;

using WELNOLIO.Interfaces;
using WELNOLIO.SharedClasses;
using WELNOLIO.UnitOperations.Reactors;
using SystemsOfUnits = WELNOLIO.SharedClasses.SystemsOfUnits;

namespace WELNOLIO.Extensions.MarkdownReports
{
    public partial class MarkdownReportsExtension : IUnitOperationExtension
    {
        /// <summary>
        /// Conversion values are treated as fractions and scaled by 100 for display, so a stored
        /// 0.25 is written as 25 followed by " %", with the digits set by _cf and _ci.
        /// </summary>
        private string ReactorConversionReport(Reactor_Conversion r, IUnitsOfMeasure su)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("# Conversion Reactor: " + r.GraphicObject.Tag);
            // The leading "\n" puts a blank line between the heading and the description, and the
            // underscores make the description italic in Markdown.
            if (!string.IsNullOrWhiteSpace(r.ComponentDescription))
                sb.AppendLine("\n_" + r.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(r, 0), su));

            // Null is passed because this reactor has no extra rows to add to the common sections.
            ReactorCommonSections(sb, r, su, null);

            var convDict = r.Conversions;
            // The whole table, header included, is left out when the dictionary is null or empty,
            // so no header appears without rows.
            if (convDict != null && convDict.Count > 0)
            {
                sb.AppendLine("## Reaction Conversions");
                sb.AppendLine();
                sb.AppendLine("| Reaction | Conversion |");
                sb.AppendLine("|----------|-----------|");
                foreach (var kvp in convDict)
                {
                    // If anything in the name lookup throws, the catch writes the same row with
                    // the raw key, so every conversion still gets a row.
                    try
                    {
                        // The ContainsKey check stops the indexer from throwing for an ID the
                        // flowsheet does not know; such a row shows the ID itself instead of a
                        // reaction name.
                        string rname = r.GetFlowsheet().Reactions.ContainsKey(kvp.Key)
                            ? r.GetFlowsheet().Reactions[kvp.Key].Name : kvp.Key;
                        sb.AppendLine("| " + rname + " | " + (kvp.Value * 100.0).ToString(_cf, _ci) + " % |");
                    }
                    catch { sb.AppendLine("| " + kvp.Key + " | " + (kvp.Value * 100.0).ToString(_cf, _ci) + " % |"); }
                }
                sb.AppendLine();
            }
            ReactorConversionsSection(sb, r);

            // Outlets are read by connector index, 0 for the liquid or mixed stream and 1 for the
            // vapor stream.
            sb.Append(StreamBlock("Outlet Stream 1 (Liquid/Mixed)", GetOutlet(r, 0), su));
            sb.Append(StreamBlock("Outlet Stream 2 (Vapor)", GetOutlet(r, 1), su));

            return sb.ToString();
        }

        /// <summary>
        /// Built the same way as the conversion report, but adds Gibbs energy rows to the common
        /// sections and lists reaction extents instead of conversions.
        /// </summary>
        private string ReactorEquilibriumReport(Reactor_Equilibrium r, IUnitsOfMeasure su)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("# Equilibrium Reactor: " + r.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(r.ComponentDescription))
                sb.AppendLine("\n_" + r.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(r, 0), su));

            // The extra rows go into a separate builder so they can be passed to
            // ReactorCommonSections as one string.
            StringBuilder extras = new StringBuilder();
            // The Gibbs energies go through N with a fixed "kJ/mol" label, so they are not
            // converted to the chosen unit system the way F values are.
            extras.AppendLine(Row("Initial Gibbs Energy", N(r.InitialGibbsEnergy) + " kJ/mol"));
            extras.AppendLine(Row("Final Gibbs Energy", N(r.FinalGibbsEnergy) + " kJ/mol"));

            ReactorCommonSections(sb, r, su, extras.ToString());

            var extDict = r.ReactionExtents;
            if (extDict != null && extDict.Count > 0)
            {
                sb.AppendLine("## Reaction Extents");
                sb.AppendLine();
                sb.AppendLine("| Reaction ID | Extent (mol/s) |");
                sb.AppendLine("|-------------|---------------|");
                foreach (var kvp in extDict)
                {
                    try
                    {
                        string rname = r.GetFlowsheet().Reactions.ContainsKey(kvp.Key)
                            ? r.GetFlowsheet().Reactions[kvp.Key].Name : kvp.Key;
                        // In the normal path the extent is converted with su.molarflow; the catch
                        // row uses N, so a fallback row shows the bare SI number without a unit.
                        sb.AppendLine("| " + rname + " | " + F(kvp.Value, su.molarflow) + " |");
                    }
                    catch { sb.AppendLine("| " + kvp.Key + " | " + N(kvp.Value) + " |"); }
                }
                sb.AppendLine();
            }
            ReactorConversionsSection(sb, r);

            sb.Append(StreamBlock("Outlet Stream 1 (Liquid/Mixed)", GetOutlet(r, 0), su));
            sb.Append(StreamBlock("Outlet Stream 2 (Vapor)", GetOutlet(r, 1), su));

            return sb.ToString();
        }

        /// <summary>
        /// Has no reaction-specific table: all of its specific data goes in as extra rows, followed
        /// by the shared conversions section.
        /// </summary>
        private string ReactorGibbsReport(Reactor_Gibbs r, IUnitsOfMeasure su)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("# Gibbs Free Energy Reactor: " + r.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(r.ComponentDescription))
                sb.AppendLine("\n_" + r.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(r, 0), su));

            StringBuilder extras = new StringBuilder();
            extras.AppendLine(Row("Alternate Solving Method", r.AlternateSolvingMethod.ToString()));
            extras.AppendLine(Row("Reactive Phase", r.ReactivePhaseBehavior.ToString()));
            extras.AppendLine(Row("Initial Gibbs Energy", N(r.InitialGibbsEnergy) + " kJ/mol"));
            extras.AppendLine(Row("Final Gibbs Energy", N(r.FinalGibbsEnergy) + " kJ/mol"));
            // The element balance error is printed through N with no unit label.
            extras.AppendLine(Row("Element Balance Error", N(r.ElementBalance)));

            ReactorCommonSections(sb, r, su, extras.ToString());
            ReactorConversionsSection(sb, r);

            sb.Append(StreamBlock("Outlet Stream 1 (Liquid/Mixed)", GetOutlet(r, 0), su));
            sb.Append(StreamBlock("Outlet Stream 2 (Vapor)", GetOutlet(r, 1), su));

            return sb.ToString();
        }

        /// <summary>
        /// Which extra rows appear depends on the operation mode: the isothermal temperature only
        /// in Isothermic mode, and the coolant and heat-transfer rows only in HeatExchange mode.
        /// Any other mode adds just the volume, diameter, headspace and catalyst rows.
        /// </summary>
        private string ReactorCSTRReport(Reactor_CSTR r, IUnitsOfMeasure su)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("# CSTR: " + r.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(r.ComponentDescription))
                sb.AppendLine("\n_" + r.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(r, 0), su));

            StringBuilder extras = new StringBuilder();
            extras.AppendLine(Row("Reactor Volume", F(r.Volume, su.volume)));
            extras.AppendLine(Row("Reactor Diameter", F(r.Diameter, su.diameter)));
            extras.AppendLine(Row("Headspace Volume", F(r.Headspace, su.volume)));
            extras.AppendLine(Row("Catalyst Amount", N(r.CatalystAmount) + " kg/m³"));
            if (r.ReactorOperationMode == WELNOLIO.UnitOperations.Reactors.OperationMode.Isothermic)
                extras.AppendLine(Row("Isothermal Temperature", F(r.IsothermalTemperature, su.temperature)));

            if (r.ReactorOperationMode == WELNOLIO.UnitOperations.Reactors.OperationMode.HeatExchange)
            {
                extras.AppendLine(Row("Coolant Flow Direction", r.HeatExchangeCoolantFlowDirection.ToString()));
                extras.AppendLine(Row("Area Calculation Mode", r.HeatExchangeAreaCalculationMode.ToString()));
                extras.AppendLine(Row("Heat Exchange Area", N(r.HeatExchangeArea) + " m²"));
                extras.AppendLine(Row("Coolant Mass Flow Rate", F(r.CoolantMassFlowRate, su.massflow)));
                extras.AppendLine(Row("Coolant Specific Heat", N(r.CoolantSpecificHeat) + " J/kg·K"));
                extras.AppendLine(Row("Use Utility Stream", r.UseUtilityStream ? "Yes" : "No"));

                // With wall properties enabled the report lists the wall and both film
                // coefficients; without them it shows only the single overall coefficient.
                if (r.UseWallProperties)
                {
                    extras.AppendLine(Row("Wall Material", r.WallMaterial));
                    extras.AppendLine(Row("Wall Thickness", N(r.WallThickness) + " m"));
                    extras.AppendLine(Row("Internal HTC", N(r.InternalHTC) + " W/m²·K"));
                    extras.AppendLine(Row("External HTC", N(r.ExternalHTC) + " W/m²·K"));
                    if (r.CalculateInternalHTC)
                    {
                        extras.AppendLine(Row("Auto-Calculate Internal HTC", "Yes (Stirred Vessel)"));
                        extras.AppendLine(Row("Impeller Diameter", F(r.ImpellerDiameter, su.diameter)));
                        extras.AppendLine(Row("Impeller Speed", N(r.ImpellerSpeed) + " RPM"));
                        extras.AppendLine(Row("Impeller Type", string.Format("{0}", r.Impeller)));
                        // If N returns null here, the empty string keeps a row for the Nusselt
                        // constant in the table.
                        extras.AppendLine(Row("Nusselt Constant C", N(Reactor.GetImpellerNusseltConstant(r.Impeller)) ?? ""));
                    }
                    if (r.CalculateExternalHTC)
                    {
                        extras.AppendLine(Row("Auto-Calculate External HTC", "Yes (Annular Jacket)"));
                        extras.AppendLine(Row("Jacket Diameter", F(r.JacketDiameter, su.diameter)));
                    }
                }
                else
                {
                    extras.AppendLine(Row("Overall HTC", N(r.OverallHeatTransferCoefficient) + " W/m²·K"));
                }
            }

            ReactorCommonSections(sb, r, su, extras.ToString());

            // Residence times
            sb.AppendLine("## Residence Times");
            sb.AppendLine();
            sb.AppendLine("| Phase | Residence Time |");
            sb.AppendLine("|-------|---------------|");
            sb.AppendLine("| Liquid | " + N(r.ResidenceTimeL) + " s |");
            sb.AppendLine("| Vapor  | " + N(r.ResidenceTimeV) + " s |");
            sb.AppendLine();

            // Reaction extents and heats
            if (r.RxiT != null && r.RxiT.Count > 0)
            {
                sb.AppendLine("## Reaction Extents & Heats");
                sb.AppendLine();
                sb.AppendLine("| Reaction | Extent | Heat |");
                sb.AppendLine("|----------|--------|------|");
                foreach (var kvp in r.RxiT)
                {
                    // The heat is looked up in DHRi by the same key, and 0.0 is used when that key
                    // is missing, so the row is still printed.
                    double heat = r.DHRi.ContainsKey(kvp.Key) ? r.DHRi[kvp.Key] : 0.0;
                    try
                    {
                        string rname = r.GetFlowsheet().Reactions.ContainsKey(kvp.Key)
                            ? r.GetFlowsheet().Reactions[kvp.Key].Name : kvp.Key;
                        // Extent and heat are converted with su.molarflow and su.heatflow here;
                        // the catch row below writes them unconverted through N.
                        sb.AppendLine("| " + rname + " | " + F(kvp.Value, su.molarflow) + " | " + F(heat, su.heatflow) + " |");
                    }
                    catch { sb.AppendLine("| " + kvp.Key + " | " + N(kvp.Value) + " | " + N(heat) + " |"); }
                }
                sb.AppendLine();
            }

            ReactorConversionsSection(sb, r);

            sb.Append(StreamBlock("Outlet Stream 1 (Liquid/Mixed)", GetOutlet(r, 0), su));
            sb.Append(StreamBlock("Outlet Stream 2 (Vapor)", GetOutlet(r, 1), su));

            return sb.ToString();
        }

        /// <summary>
        /// Along with the sizing, catalyst and heat-exchange rows, this report charts the axial
        /// profile by downsampling it to at most _maxChartPts points.
        /// </summary>
        private string ReactorPFRReport(Reactor_PFR r, IUnitsOfMeasure su)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("# Plug Flow Reactor (PFR): " + r.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(r.ComponentDescription))
                sb.AppendLine("\n_" + r.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(r, 0), su));

            StringBuilder extras = new StringBuilder();
            extras.AppendLine(Row("Sizing Type", r.ReactorSizingType.ToString()));
            extras.AppendLine(Row("Length", F(r.Length, su.distance)));
            extras.AppendLine(Row("Diameter", F(r.Diameter, su.diameter)));
            extras.AppendLine(Row("Volume", F(r.Volume, su.volume)));
            extras.AppendLine(Row("Number of Tubes", r.NumberOfTubes.ToString()));
            extras.AppendLine(Row("Residence Time", N(r.ResidenceTime) + " s"));
            // The catalyst rows are shown only when the loading is positive, so a zero loading
            // hides the void fraction and particle diameter as well.
            if (r.CatalystLoading > 0.0)
            {
                extras.AppendLine(Row("Catalyst Loading", N(r.CatalystLoading) + " kg/m³"));
                extras.AppendLine(Row("Catalyst Void Fraction", N(r.CatalystVoidFraction)));
                extras.AppendLine(Row("Catalyst Particle Diameter", F(r.CatalystParticleDiameter, su.diameter)));
            }

            if (r.ReactorOperationMode == WELNOLIO.UnitOperations.Reactors.OperationMode.HeatExchange)
            {
                extras.AppendLine(Row("Coolant Flow Direction", r.HeatExchangeCoolantFlowDirection.ToString()));
                extras.AppendLine(Row("Area Calculation Mode", r.HeatExchangeAreaCalculationMode.ToString()));
                extras.AppendLine(Row("Heat Exchange Area", N(r.HeatExchangeArea) + " m²"));
                extras.AppendLine(Row("Coolant Mass Flow Rate", F(r.CoolantMassFlowRate, su.massflow)));
                extras.AppendLine(Row("Coolant Specific Heat", N(r.CoolantSpecificHeat) + " J/kg·K"));
                extras.AppendLine(Row("Use Utility Stream", r.UseUtilityStream ? "Yes" : "No"));

                if (r.UseWallProperties)
                {
                    extras.AppendLine(Row("Wall Material", r.WallMaterial));
                    extras.AppendLine(Row("Wall Thickness", N(r.WallThickness) + " m"));
                    extras.AppendLine(Row("Internal HTC", N(r.InternalHTC) + " W/m²·K"));
                    extras.AppendLine(Row("External HTC", N(r.ExternalHTC) + " W/m²·K"));
                    if (r.CalculateInternalHTC)
                        extras.AppendLine(Row("Auto-Calculate Internal HTC", "Yes (Dittus-Boelter)"));
                    if (r.CalculateExternalHTC)
                    {
                        extras.AppendLine(Row("Auto-Calculate External HTC", "Yes (Annular Jacket)"));
                        extras.AppendLine(Row("Jacket Diameter", F(r.JacketDiameter, su.diameter)));
                    }
                }
                else
                {
                    extras.AppendLine(Row("Overall HTC", N(r.OverallHeatTransferCoefficient) + " W/m²·K"));
                }
            }

            ReactorCommonSections(sb, r, su, extras.ToString());

            // Profile charts
            var profile = r.Profile;
            // At least two profile points are required; together with a _maxChartPts above 1, this
            // keeps nPts - 1 in the index formula from being zero.
            if (profile != null && profile.Count > 1)
            {
                // Each profile point is a tuple of position, temperature and pressure in SI units
                // plus a per-compound list in Item4; the arrays keep every point, and only the
                // chosen indices are charted.
                double[] posSI = profile.Select(pt => pt.Item1).ToArray();
                double[] tempSI = profile.Select(pt => pt.Item2).ToArray();
                double[] pressSI = profile.Select(pt => pt.Item3).ToArray();

                int nPts = Math.Min(profile.Count, _maxChartPts);
                // The indices are spread evenly across the profile and always include its first
                // and last points. For example, with 101 points and nPts of 21, index i maps to
                // i*100/20 = 5i, giving 0, 5, …, 100; when the profile is no longer than
                // _maxChartPts, every point is used.
                int[] idx = Enumerable.Range(0, nPts).Select(i => (int)Math.Round((double)i * (profile.Count - 1) / (nPts - 1))).ToArray();

                // The x labels are the sampled positions converted to su.distance; every chart in
                // this report uses the same labels.
                string[] xLabels = idx.Select(i => SystemsOfUnits.Converter.ConvertFromSI(su.distance, posSI[i])).Select(v => v.ToString(_cf, _ci)).ToArray();

                sb.AppendLine("## Temperature Profile");
                sb.AppendLine();
                // Despite the variable name, the values are converted to whatever unit
                // su.temperature names.
                double[] tempC = idx.Select(i => SystemsOfUnits.Converter.ConvertFromSI(su.temperature, tempSI[i])).ToArray();
                sb.Append(MermaidLineChart("Temperature Profile — " + r.GraphicObject.Tag, xLabels,
                    "Temperature (" + su.temperature + ")", ("Temperature", tempC)));

                double pMin = pressSI.Min(), pMax = pressSI.Max();
                // The pressure chart is drawn only when the relative spread (max - min) / max
                // exceeds 0.0001. For example, 101325 to 101320 Pa gives about 4.9e-5, so the
                // chart is skipped; a maximum of zero or less also skips it.
                if (pMax > 0 && Math.Abs(pMax - pMin) / pMax > 0.0001)
                {
                    sb.AppendLine("## Pressure Profile");
                    sb.AppendLine();
                    double[] pressC = idx.Select(i => SystemsOfUnits.Converter.ConvertFromSI(su.pressure, pressSI[i])).ToArray();
                    sb.Append(MermaidLineChart("Pressure Profile — " + r.GraphicObject.Tag, xLabels,
                        "Pressure (" + su.pressure + ")", ("Pressure", pressC)));
                }

                // Concentration profile for a few key compounds
                if (profile[0].Item4 != null && profile[0].Item4.Count > 0)
                {
                    var topCompounds = profile[0].Item4.Select(pi => pi.Compound).ToList();
                    // Get top-5 most changing compounds
                    var topComp = topCompounds
                        .Select(comp => (comp, vals: idx.Select(i => (profile[i].Item4.FirstOrDefault(x => x.Compound == comp)?.MolarFraction ?? 0.0)).ToArray()))
                        .OrderByDescending(cd => Math.Abs(cd.vals.Last() - cd.vals.First()))
                        .Take(5)
                        .ToArray();
                    if (topComp.Length > 0)
                    {
                        sb.AppendLine("## Molar Fraction Profiles (Top 5 Most Reactive)");
                        sb.AppendLine();
                        sb.Append(MermaidLineChart("Molar Fraction Profile — " + r.GraphicObject.Tag, xLabels,
                            "Molar Fraction", topComp));
                    }

                    // The concentration series reuse the compounds chosen by molar-fraction change
                    // rather than ranking them again by concentration. A missing entry is taken as
                    // 0.0 before being converted to su.molar_conc.
                    var molconcData = topComp.Select(tc =>
                    {
                        double[] vals = idx.Select(i =>
                        {
                            var item = profile[i].Item4.FirstOrDefault(x => x.Compound == tc.comp);
                            return SystemsOfUnits.Converter.ConvertFromSI(su.molar_conc, item?.MolarConcentration ?? 0.0);
                        }).ToArray();
                        return (tc.comp, vals);
                    }).ToArray();
                    sb.AppendLine("## Molar Concentration Profiles (Top 5 Most Reactive)");
                    sb.AppendLine();
                    sb.Append(MermaidLineChart("Concentration Profile — " + r.GraphicObject.Tag, xLabels,
                        "Concentration (" + su.molar_conc + ")", molconcData));
                }
            }

            // Written after the profile charts, so a PFR's conversions follow its charts in the
            // report.
            ReactorConversionsSection(sb, r);

            sb.Append(StreamBlock("Outlet Stream 1 (Liquid/Mixed)", GetOutlet(r, 0), su));
            sb.Append(StreamBlock("Outlet Stream 2 (Vapor)", GetOutlet(r, 1), su));

            return sb.ToString();
        }

        /// <summary>
        /// Unlike the other reactors, this one lists per-compound conversions from
        /// CompoundConversions, does not call ReactorConversionsSection, and reads a single outlet
        /// at index 0.
        /// </summary>
        private string ReactorReaktoroGibbsReport(Reactor_ReaktoroGibbs r, IUnitsOfMeasure su)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("# Reaktoro Gibbs Reactor: " + r.GraphicObject.Tag);
            if (!string.IsNullOrWhiteSpace(r.ComponentDescription))
                sb.AppendLine("\n_" + r.ComponentDescription + "_");
            sb.AppendLine();

            sb.Append(StreamBlock("Inlet Stream", GetInlet(r, 0), su));

            StringBuilder extras = new StringBuilder();
            // The database name and phase settings are the only extra rows; each phase value is
            // written with ToString.
            extras.AppendLine(Row("Database", r.DatabaseName));
            extras.AppendLine(Row("Aqueous Phase", r.AqueousPhase.ToString()));
            extras.AppendLine(Row("Gaseous Phase", r.GaseousPhase.ToString()));
            extras.AppendLine(Row("Liquid Phase", r.LiquidPhase.ToString()));
            extras.AppendLine(Row("Mineral Phase", r.MineralPhase.ToString()));

            ReactorCommonSections(sb, r, su, extras.ToString());

            // Compound conversions
            if (r.CompoundConversions != null && r.CompoundConversions.Count > 0)
            {
                sb.AppendLine("## Compound Conversions");
                sb.AppendLine();
                sb.AppendLine("| Compound | Conversion |");
                sb.AppendLine("|----------|-----------|");
                foreach (var kvp in r.CompoundConversions)
                {
                    // NaN and infinite conversions are dropped silently, so the table can end up
                    // with a header and no rows if no value is finite.
                    if (!double.IsNaN(kvp.Value) && !double.IsInfinity(kvp.Value))
                        sb.AppendLine("| " + kvp.Key + " | " + (kvp.Value * 100.0).ToString(_cf, _ci) + " % |");
                }
                sb.AppendLine();
            }

            // Only connector 0 is reported, under the plain title "Outlet Stream".
            sb.Append(StreamBlock("Outlet Stream", GetOutlet(r, 0), su));

            return sb.ToString();
        }
    }
}
