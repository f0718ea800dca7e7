using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace WELNOLIO.UnitOperations.ElectrolyteOps
{
    public class IonExchangeConfig
    {
        public IXResinType ResinType { get; set; }

        public double ResinCapacity { get; set; } = 1.8;

        public double BedVolume { get; set; } = 1.0;

        public IXOperationMode OperationMode { get; set; }

        public int NumberOfStages { get; set; } = 3;

        public IXRegenerantIon RegenerantIon { get; set; } = IXRegenerantIon.Na;

        public Dictionary<string, double> SelectivityCoefficients { get; set; }

        public double DesignFlowRate { get; set; } = 1e-3;

        public IonExchangeConfig()
        {
            // Keys are lowercase because GetSelectivity lowercases the ion's formula, without its
            // charge, before looking it up.
            SelectivityCoefficients = new Dictionary<string, double>
            {
                {"ca", 1.9},
                {"mg", 1.6},
                {"k", 1.7},
                {"fe", 2.5},
                {"h", 0.67},
                {"na", 1.0},
                {"cu", 2.0},
                {"zn", 1.8},
                {"ni", 1.8},
                {"mn", 1.6},
                {"cl", 1.0},
                {"so4", 3.5},
                {"no3", 2.8},
                {"hco3", 1.2},
                {"f", 1.6}
            };
        }

        public double GetSelectivity(string ionName)
        {
            // A null or blank name gets the neutral value 1.0, the same as unknown ions, and so
            // does every ion when there is no coefficient dictionary.
            if (string.IsNullOrWhiteSpace(ionName)) return 1.0;
            // The formula names the ion alone: "Cl-" is "cl", "Fe+3" is "fe", "SO4-2" is "so4".
            string key = ionName.Split('+', '-')[0].ToLowerInvariant();
            if (SelectivityCoefficients != null && SelectivityCoefficients.TryGetValue(key, out double val))
                return val;
            return 1.0;
        }

        public List<XElement> SaveData()
        {
            return XMLSerializer.XMLSerializer.Serialize(this, false);
        }

        public bool LoadData(List<XElement> data)
        {
            return XMLSerializer.XMLSerializer.Deserialize(this, data, false);
        }

        /// <summary>
        /// Copies through an XML round trip, so the clone carries only what SaveData writes.
        /// </summary>
        public IonExchangeConfig Clone()
        {
            var clone = new IonExchangeConfig();
            clone.LoadData(SaveData());
            return clone;
        }
    }
}
