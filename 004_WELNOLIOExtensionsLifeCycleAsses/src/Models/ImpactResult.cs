/*
 * Names the seven impact categories and pairs each one with display text, a unit and a reference
 * substance.
 */
using System;

namespace WELNOLIO.Extensions.LifeCycleAssessment.Models
{
    /// <summary>
    /// Zero maps in the impact calculator list these members by hand, so a new member starts with
    /// no key there.
    /// </summary>
    public enum ImpactCategoryType
    {
        GWP,
        AP,
        EP,
        ODP,
        POCP,
        HTP,
        /// <summary>
        /// ADP is measured in MJ, whereas every other category is a kg equivalent of a reference
        /// substance.
        /// </summary>
        ADP,
    }

    /// <summary>
    /// Plain metadata record; the values in use are the ones fixed in All.
    /// </summary>
    public class ImpactCategoryInfo
    {
        public ImpactCategoryType Type { get; set; }
        public string Name { get; set; }
        public string ShortName { get; set; }
        public string Unit { get; set; }
        public string ReferenceSubstance { get; set; }

        /// <summary>
        /// Entries follow the enum's declared order, one per member, so All[(int)type] returns the
        /// entry for type. Reordering either side breaks that match.
        /// </summary>
        public static readonly ImpactCategoryInfo[] All = new[]
        {
            new ImpactCategoryInfo { Type = ImpactCategoryType.GWP, Name = "Global Warming Potential",
                ShortName = "GWP 100", Unit = "kg CO2-eq", ReferenceSubstance = "Carbon dioxide" },
            new ImpactCategoryInfo { Type = ImpactCategoryType.AP, Name = "Acidification Potential",
                ShortName = "AP", Unit = "kg SO2-eq", ReferenceSubstance = "Sulfur dioxide" },
            new ImpactCategoryInfo { Type = ImpactCategoryType.EP, Name = "Eutrophication Potential",
                ShortName = "EP", Unit = "kg PO4-eq", ReferenceSubstance = "Phosphate" },
            new ImpactCategoryInfo { Type = ImpactCategoryType.ODP, Name = "Ozone Depletion Potential",
                ShortName = "ODP", Unit = "kg CFC-11-eq", ReferenceSubstance = "CFC-11" },
            new ImpactCategoryInfo { Type = ImpactCategoryType.POCP, Name = "Photochemical Ozone Creation",
                ShortName = "POCP", Unit = "kg C2H4-eq", ReferenceSubstance = "Ethylene" },
            new ImpactCategoryInfo { Type = ImpactCategoryType.HTP, Name = "Human Toxicity Potential",
                ShortName = "HTP", Unit = "kg DCB-eq", ReferenceSubstance = "1,4-Dichlorobenzene" },
            new ImpactCategoryInfo { Type = ImpactCategoryType.ADP, Name = "Abiotic Depletion (fossil)",
                ShortName = "ADP fossil", Unit = "MJ", ReferenceSubstance = "Fossil fuels" },
        };
    }
}
