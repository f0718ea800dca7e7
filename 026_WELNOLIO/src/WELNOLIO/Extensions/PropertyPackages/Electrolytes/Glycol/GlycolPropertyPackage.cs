using WELNOLIO.Interfaces;
using WELNOLIO.GlobalSettings;
using WELNOLIO.Thermodynamics.PropertyPackages;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary;
using WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary.FlashAlgorithms;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WELNOLIO.ExtensionMethods;
using WELNOLIO.Support;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.Glycol
{
    /// <summary>
    /// Standard property package for glycol-water-gas systems using NRTL.
    /// Activity coefficients computed via GlycolNRTLModel.
    /// </summary>
    public class GlycolPropertyPackage : ActivityCoefficientPropertyPackage
    {
        private readonly GlycolNRTLModel _nrtlModel = new GlycolNRTLModel();

        public GlycolPropertyPackage(bool comode) : base(comode)
        {
            this.ComponentName = "Glycol (NRTL)";
            this.ComponentDescription = "NRTL γ-φ property package for EG/DEG/TEG systems. Covers gas dehydration (TEG) and hydrate inhibition (EG/MEG).";
            // Both constructors must point m_act at this instance so the base package's activity
            // calls reach the NRTL model.
            m_act = _nrtlModel;
        }

        public GlycolPropertyPackage() : base(false)
        {
            this.ComponentName = "Glycol (NRTL)";
            this.ComponentDescription = "NRTL γ-φ property package for EG/DEG/TEG systems. Covers gas dehydration (TEG) and hydrate inhibition (EG/MEG).";
            m_act = _nrtlModel;
        }

        public override object ReturnInstance(string typename) => new GlycolPropertyPackage();

        public override List<XElement> SaveData()
        {
            // Access level below 2 throws, and nothing is saved.
            if (Initialization.GetAccessLevel() < 2)
            {
                throw new Exception($"[{ComponentName}] You need a higher level WELNOLIO Patreon subscription to save data from this component. " +
                    "Go to https://membership.example/upgrade to upgrade your membership and try again.");
            }
            return base.SaveData();
        }

        public override PropertyPackage Clone()
        {
            // A copy is made by a save/load round trip into a new instance of the runtime type. A
            // fresh UniqueID keeps the copy from sharing the original's identity.
            var restoreData = base.SaveData();
            var pp = (PropertyPackage)Activator.CreateInstance(GetType());
            pp.LoadData(restoreData);
            pp.UniqueID = "PP-" + Guid.NewGuid().ToString();
            return pp;
        }

        public override void RunPostMaterialStreamSetRoutine()
        {
            base.RunPostMaterialStreamSetRoutine();
        }

        /// <summary>
        /// Returns the CAS number array for all components in the current stream.
        /// </summary>
        public override object GetArguments()
        {
            // The NRTL model reads a string[] indexed like Vx, so this compound order must match
            // the order of the composition vectors.
            var cas = GetCASNumbers();
            return cas;
        }

        /// <summary>
        /// Returning true means missing pairs are never flagged. They fall back to zero parameters,
        /// which makes them ideal.
        /// </summary>
        public override bool CheckMissingInteractionParameters(double[] Vx)
        {
            // Glycol BIPs are hardcoded in the database; treat as always sufficient
            return true;
        }

        private string[] GetCASNumbers()
        {
            // Requires CurrentMaterialStream to be set; otherwise this throws.
            return CurrentMaterialStream.Phases[0].Compounds.Values
                .Select(c => c.ConstantProperties.CAS_Number).ToArray();
        }

        /// <summary>
        /// Returns true if the current stream contains EG, DEG or TEG.
        /// </summary>
        public bool ContainsGlycol()
        {
            var cas = GetCASNumbers();
            return cas.Any(c => c == GlycolBIPDatabase.EG || c == GlycolBIPDatabase.DEG || c == GlycolBIPDatabase.TEG);
        }
    }
}
