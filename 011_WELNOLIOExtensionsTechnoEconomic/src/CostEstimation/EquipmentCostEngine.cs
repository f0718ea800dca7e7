/*
 * Builds cost tables from tab-separated text resources embedded in the executing assembly and
 * answers lookups and price calculations against them. The constructor runs every loader once.
 * Each loader reads lines through ReadLines, splits them on tabs, drops rows with too few columns
 * and parses numbers with ParseDouble. GetEquipment maps a flowsheet object to a loaded Equipment
 * row, and GetEquipmentPrice evaluates that row's A + B·size^N correlation. GetIndexValue picks a
 * CEPCI or IPC value for a date. The list getters return the live lists, so callers see and can
 * change the loaded rows.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using WELNOLIO.Extensions.TechnoEconomicAnalysis.Models;
using WELNOLIO.Interfaces;
using WELNOLIO.Interfaces.Enums;
using WELNOLIO.Interfaces.Enums.GraphicObjects;

namespace WELNOLIO.Extensions.TechnoEconomicAnalysis.CostEstimation
{
    public class EquipmentCostEngine
    {
        /// <summary>
        /// Rows keep their file order, and that order decides which row FirstOrDefault and
        /// GetEquipmentByName return when several rows share a name.
        /// </summary>
        public List<Equipment> Equipments { get; } = new List<Equipment>();
        public List<Material> Materials { get; } = new List<Material>();
        public List<Utility> Utilities { get; } = new List<Utility>();
        public List<MaterialCostFactor> MaterialCostFactors { get; } = new List<MaterialCostFactor>();
        public List<InstallationFactor> InstallationFactors { get; } = new List<InstallationFactor>();
        public List<LocationFactor> LocationFactors { get; } = new List<LocationFactor>();
        public List<EstimationFactors> EstimationFactors { get; } = new List<EstimationFactors>();
        public List<ProcessCost> ProcessCosts { get; } = new List<ProcessCost>();

        /// <summary>
        /// Each year in cepci.txt becomes January 1 of that year. GetIndexValue scans these lists
        /// in file order, so its answers depend on the rows being in ascending date order.
        /// </summary>
        public List<CorrectionIndex> CEPCIValues { get; } = new List<CorrectionIndex>();
        public List<CorrectionIndex> IPCValues { get; } = new List<CorrectionIndex>();

        public EquipmentCostEngine()
        {
            // Every new engine re-reads all embedded files. A missing resource makes
            // GetManifestResourceStream return null, and the StreamReader constructor then throws,
            // so construction fails.
            LoadAllData();
        }

        private void LoadAllData()
        {
            LoadEquipmentData();
            LoadMaterials();
            LoadUtilities();
            LoadMaterialCostFactors();
            LoadInstallationFactors();
            LoadLocationFactors();
            LoadEstimationFactors();
            LoadProcessCosts();
            LoadCEPCI();
            LoadIPC();
        }

        private Stream GetResource(string filename)
        {
            var assembly = System.Reflection.Assembly.GetExecutingAssembly();
            // The resource name must match the embedded name exactly, including case, or no stream
            // is found.
            string resourceName = $"WELNOLIO.Extensions.TechnoEconomicAnalysis.Data.{filename}";
            return assembly.GetManifestResourceStream(resourceName);
        }

        /// <summary>
        /// Header lines are skipped before blank lines are removed, so a blank line inside the
        /// header still counts toward skipLines.
        /// </summary>
        private List<string> ReadLines(string filename, int skipLines = 0)
        {
            using (var stream = GetResource(filename))
            using (var reader = new StreamReader(stream))
            {
                var lines = new List<string>();
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    lines.Add(line);
                }

                return lines.Skip(skipLines).Where(l => !string.IsNullOrWhiteSpace(l)).ToList();
            }
        }

        private static double ParseDouble(string s)
        {
            // Commas are treated as thousands separators, so "1,234.5" becomes 1234.5. Empty or
            // unparsable text yields 0, because TryParse leaves the result at 0 when it fails.
            if (string.IsNullOrWhiteSpace(s)) return 0.0;
            s = s.Replace(",", "").Trim();
            double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out var result);
            return result;
        }

        private void LoadEquipmentData()
        {
            // Two header lines are skipped. The columns are name, type, size units, minimum,
            // maximum, A, B, N and an optional note. A row with fewer than eight columns is
            // dropped without notice.
            foreach (var line in ReadLines("equipment_data_2010.txt", 2))
            {
                var parts = line.Split('\t');
                if (parts.Length >= 8)
                {
                    Equipments.Add(new Equipment
                    {
                        Name = parts[0].Trim(),
                        EquipType = parts[1].Trim(),
                        UnitsForSize = parts[2].Trim(),
                        SizeMin = ParseDouble(parts[3]),
                        SizeMax = ParseDouble(parts[4]),
                        A = ParseDouble(parts[5]),
                        B = ParseDouble(parts[6]),
                        N = ParseDouble(parts[7]),
                        Note = parts.Length > 8 ? parts[8].Trim() : ""
                    });
                }
            }
        }

        private void LoadMaterials()
        {
            foreach (var line in ReadLines("materials.txt", 2))
            {
                var parts = line.Split('\t');
                // A row needs all four columns: name, cost unit and the two cost values.
                if (parts.Length >= 4)
                {
                    Materials.Add(new Material
                    {
                        Name = parts[0].Trim(),
                        CostUnit = parts[1].Trim(),
                        CostPounds = ParseDouble(parts[2]),
                        CostDollars = ParseDouble(parts[3])
                    });
                }
            }
        }

        private void LoadUtilities()
        {
            foreach (var line in ReadLines("utilities.txt", 2))
            {
                var parts = line.Split('\t');
                if (parts.Length >= 3)
                {
                    Utilities.Add(new Utility
                    {
                        Name = parts[0].Trim(),
                        Price = ParseDouble(parts[1]),
                        Units = parts[2].Trim()
                    });
                }
            }
        }

        private void LoadMaterialCostFactors()
        {
            foreach (var line in ReadLines("material_cost_factors.txt", 2))
            {
                var parts = line.Split('\t');
                if (parts.Length >= 2)
                {
                    MaterialCostFactors.Add(new MaterialCostFactor
                    {
                        Material = parts[0].Trim(),
                        CorrectionFactor = ParseDouble(parts[1])
                    });
                }
            }
        }

        private void LoadInstallationFactors()
        {
            // Only one header line is skipped here, unlike the equipment, material, utility and
            // material-factor files, which skip two.
            foreach (var line in ReadLines("installation_factors.txt", 1))
            {
                var parts = line.Split('\t');
                if (parts.Length >= 2)
                {
                    InstallationFactors.Add(new InstallationFactor
                    {
                        Equipment = parts[0].Trim(),
                        Factor = ParseDouble(parts[1])
                    });
                }
            }
        }

        private void LoadLocationFactors()
        {
            foreach (var line in ReadLines("location_factors.txt", 1))
            {
                var parts = line.Split('\t');
                if (parts.Length >= 3)
                {
                    LocationFactors.Add(new LocationFactor
                    {
                        Location = parts[0].Trim(),
                        Sublocation = parts[1].Trim(),
                        Factor = ParseDouble(parts[2])
                    });
                }
            }
        }

        private void LoadEstimationFactors()
        {
            // Each item carries three factors, one per column after the description. A row needs
            // five columns.
            foreach (var line in ReadLines("estimation_factors_base2004.txt", 1))
            {
                var parts = line.Split('\t');
                if (parts.Length >= 5)
                {
                    EstimationFactors.Add(new EstimationFactors
                    {
                        Item = parts[0].Trim(),
                        Description = parts[1].Trim(),
                        FactorFluids = ParseDouble(parts[2]),
                        FactorMixed = ParseDouble(parts[3]),
                        FactorSolids = ParseDouble(parts[4])
                    });
                }
            }
        }

        private void LoadProcessCosts()
        {
            foreach (var line in ReadLines("process_cost_correlations.txt", 2))
            {
                var parts = line.Split('\t');
                // The Licensor column is kept as text. The A and N columns are parsed like the
                // equipment coefficients, but this correlation has no B term.
                if (parts.Length >= 7)
                {
                    ProcessCosts.Add(new ProcessCost
                    {
                        Process = parts[0].Trim(),
                        Licensor = parts[1].Trim(),
                        Units = parts[2].Trim(),
                        SizeLower = ParseDouble(parts[3]),
                        SizeUpper = ParseDouble(parts[4]),
                        A = ParseDouble(parts[5]),
                        N = ParseDouble(parts[6])
                    });
                }
            }
        }

        private void LoadCEPCI()
        {
            // No header is skipped. Header text is dropped instead because its first column does
            // not parse as an integer year.
            var lines = ReadLines("cepci.txt");
            foreach (var line in lines)
            {
                var parts = line.Split('\t');
                if (parts.Length >= 2 && int.TryParse(parts[0].Trim(), out int year))
                {
                    CEPCIValues.Add(new CorrectionIndex
                    {
                        Date = new DateTime(year, 1, 1),
                        Value = ParseDouble(parts[1])
                    });
                }
            }
        }

        private void LoadIPC()
        {
            var lines = ReadLines("ipc.txt");
            foreach (var line in lines)
            {
                var parts = line.Split('\t');
                // IPC dates must be exactly yyyy-MM-dd. Any other format silently drops the row.
                if (parts.Length >= 2 && DateTime.TryParseExact(parts[0].Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, out var date))
                {
                    IPCValues.Add(new CorrectionIndex
                    {
                        Date = date,
                        Value = ParseDouble(parts[1])
                    });
                }
            }
        }

        /// <summary>
        /// Known object types map to fixed row names, and some have a second name to try. Pipes
        /// always get null. Any other type falls back to matching row names against the object's
        /// display name and description. The result is null when no row matches.
        /// </summary>
        public Equipment GetEquipment(ISimulationObject fsObject)
        {
            switch (fsObject.GraphicObject.ObjectType)
            {
                case ObjectType.Heater:
                case ObjectType.Cooler:
                case ObjectType.HeatExchanger:
                    return Equipments.FirstOrDefault(x => x.Name == "Heat Exchanger");
                case ObjectType.ShortcutColumn:
                case ObjectType.DistillationColumn:
                case ObjectType.AbsorptionColumn:
                case ObjectType.ReboiledAbsorber:
                case ObjectType.RefluxedAbsorber:
                    return Equipments.FirstOrDefault(x => x.Name == "Separator");
                case ObjectType.CustomUO:
                case ObjectType.FlowsheetUO:
                    // The Separator row is tried first, then the Filter row.
                    var pipeEq = Equipments.FirstOrDefault(x => x.Name == "Separator");
                    if (pipeEq == null) pipeEq = Equipments.FirstOrDefault(x => x.Name == "Filter");
                    return pipeEq;
                case ObjectType.Valve:
                    return Equipments.FirstOrDefault(x => x.Name == "Valve");
                case ObjectType.AirCooler2:
                    var coolerEq = Equipments.FirstOrDefault(x => x.Name == "Air Cooler");
                    if (coolerEq == null) coolerEq = Equipments.FirstOrDefault(x => x.Name == "Heat Exchanger");
                    return coolerEq;
                case ObjectType.WindTurbine:
                case ObjectType.HydroelectricTurbine:
                    // This is a case-sensitive substring match, so the first row whose name
                    // contains "Turbine" anywhere is returned.
                    return Equipments.FirstOrDefault(x => x.Name.Contains("Turbine"));
                case ObjectType.RCT_GibbsReaktoro:
                    var reactEq = Equipments.FirstOrDefault(x => x.Name.Contains("Reactor"));
                    if (reactEq == null) reactEq = Equipments.FirstOrDefault(x => x.Name == "Separator");
                    return reactEq;
                case ObjectType.Pipe:
                    return null;
                default:
                    var displayName = fsObject.GetDisplayName().ToLower();
                    var displayDesc = fsObject.GetDisplayDescription().ToLower();
                    // Matching is case-insensitive and uses substrings, in list order. For
                    // example, a display name "Pump-101" matches a row named "Pump".
                    return Equipments.FirstOrDefault(x => displayName.Contains(x.Name.ToLower()) || displayDesc.Contains(x.Name.ToLower()));
            }
        }

        /// <summary>
        /// Returns the index-th row whose name matches exactly, where 0 is the first, or null when
        /// there are not that many matches.
        /// </summary>
        public Equipment GetEquipmentByName(string name, int index = 0)
        {
            var list = Equipments.Where(x => x.Name == name).ToList();
            if (index >= list.Count)
                return null;
            return list[index];
        }

        /// <summary>
        /// Size is not checked against the row's SizeMin or SizeMax, so values outside the table
        /// range are extrapolated. For example, A=1000, B=200, N=0.6 and size 10 give 1000 + 200 ×
        /// 3.981 ≈ 1796.2.
        /// </summary>
        public double GetEquipmentPrice(Equipment equip, double size)
        {
            if (equip == null) return 0.0;
            if (size <= 0) return 0.0;
            return equip.A + equip.B * Math.Pow(size, equip.N);
        }

        /// <summary>
        /// Returns the value of the first entry dated on or after currentDate. With entries for
        /// 2010-01-01 and 2011-01-01, the date 2010-06-15 returns the 2011 value. An empty list
        /// returns 1.0, a neutral ratio for CostIndexCorrector.
        /// </summary>
        public double GetIndexValue(DateTime currentDate, int indexType = 0) // 0=CEPCI, 1=IPC
        {
            // Any indexType other than 0 selects IPC.
            var indices = indexType == 0 ? CEPCIValues : IPCValues;
            if (indices.Count == 0) return 1.0;

            // Dates after the last entry are clamped to the last value. Dates before the first
            // entry get the first value through the loop below.
            if (currentDate > indices.Last().Date)
            {
                return indices.Last().Value;
            }

            for (int i = 0; i < indices.Count; i++)
            {
                if (currentDate <= indices[i].Date)
                    return indices[i].Value;
            }

            return indices.First().Value;
        }
    }
}
